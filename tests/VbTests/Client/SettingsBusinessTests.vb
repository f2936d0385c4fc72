Imports WeldeBex
Imports Xunit
Imports EvbeRen

Namespace Client

    Partial Public Class SettingsTests

        ''' <summary>
        ''' A business account (getinfo's package attrs, third letter b) gets the Business tab, and
        ''' the business-rule job of the engine start lists its project spaces for the selective
        ''' dialog (once, while the list stays the same); a free account gets neither.
        ''' </summary>
        <Fact>
        Public Sub BusinessTab_AndProjectSpaces_FollowTheAccountGetInfoNamesBusiness()
            Server.Reply("/groupawareentry/listacls/", "<listacls><status>0</status><entry><userid>boss</userid><entryid>501</entryid><isfolder>1</isfolder>" &
                         "<rawentryname>ProjA</rawentryname><ispasswordaccess>0</ispasswordaccess><nonmemberprivilege>0</nonmemberprivilege><rootfolderid>501</rootfolderid><isbulletin>0</isbulletin></entry></listacls>")
            For Each attrs As String In {"00b01", "00f01"}
                PublicModule.SAPI = ServerAPI.GetServerAPI(PF, False, "")
                projectspace_ListACLs_Return = Nothing
                SignIn("<package><id>1</id><display>basic</display><capacity>102400</capacity><expire>2099/01/01</expire><maxbackuppc>2</maxbackuppc><packageattrs>" & attrs & "</packageattrs></package>")
                Dim business As Boolean = (attrs = "00b01")

                Dim tab As LidorSystems.IntegralUI.Containers.TabPage = Ctl(Of LidorSystems.IntegralUI.Containers.TabPage)(OpenSettings(), "TabPage_Business")
                Assert.Equal(business, tab.Visible)
                Assert.Equal(business, Update_AclFolder_Right(False))
                Assert.False(Update_AclFolder_Right(False)) ' the stored rules' sequence: the same list asks for no restart
                LoadSelectiveBusinessFolderList()
                Assert.Equal(If(business, New String() {"ProjA"}, New String() {}), SelectiveBusinessFolderList.Keys.Cast(Of String)().ToArray())
            Next
        End Sub
    End Class
End Namespace
