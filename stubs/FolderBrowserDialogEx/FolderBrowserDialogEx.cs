// Stand-in for the FolderBrowserDialogEx shell dialog class, which no package registry serves.
// Written from the backup forms' calls: the same properties, shown through WinForms'
// FolderBrowserDialog. The shell-only options (files beside folders, edit box, network depth,
// short-cuts) are kept as set and not acted on.
using System;
using System.Windows.Forms;

public class FolderBrowserDialogEx
{
    public string Description { get; set; }
    public string SelectedPath { get; set; }
    public Environment.SpecialFolder RootFolder { get; set; }
    public bool ShowNewFolderButton { get; set; }
    public bool ShowBothFilesAndFolders { get; set; }
    public bool ShowEditBox { get; set; }
    public bool ShowFullPathInEditBox { get; set; }
    public bool DontIncludeNetworkFoldersBelowDomainLevel { get; set; }
    public bool OnlyFileSystem { get; set; }
    public bool ReturnShortCut { get; set; }

    public DialogResult ShowDialog()
    {
        using (var dialog = new FolderBrowserDialog())
        {
            dialog.Description = Description;
            dialog.RootFolder = RootFolder;
            dialog.SelectedPath = SelectedPath ?? "";
            dialog.ShowNewFolderButton = ShowNewFolderButton;
            DialogResult result = dialog.ShowDialog();
            if (result == DialogResult.OK) SelectedPath = dialog.SelectedPath;
            return result;
        }
    }
}
