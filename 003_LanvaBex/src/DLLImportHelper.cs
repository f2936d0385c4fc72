/*
 * Loads an assembly from a file path by reflection, creates an instance of a named class in it and
 * looks up that class's methods. The setters return the helper so calls can be chained, and a
 * GetClassObject overload must run before GetMethodInfo, since only those overloads load the
 * assembly that the lookup reads.
 */
using System;


using System.Reflection;

namespace LanvaBex
{
    class DllImportHelper
    {
        private string m_strDllPath;
        private string m_strClassName;
        private string m_strMethodName;
        private Assembly m_assembly;

        public Type type = null;
        public object classObject = null;


        public DllImportHelper SetDllPath(string strDllPath)
        {
            m_strDllPath = strDllPath;
            return this;
        }


        public DllImportHelper SetClassName(string strClassName)
        {
            m_strClassName = strClassName;
            return this;
        }

        /// <summary>
        /// Returns null when no path is set; otherwise the given name replaces any class name set
        /// earlier, and classObject is left null if the assembly has no such type.
        /// </summary>
        public DllImportHelper GetClassObject(string strClassName)
        {
            if (string.IsNullOrEmpty(m_strDllPath))
            {
                return null;
            }
     
            m_strClassName = strClassName;
            m_assembly = Assembly.LoadFrom(m_strDllPath);
            classObject = m_assembly.CreateInstance(strClassName);
            
            return this;
        }

        public DllImportHelper GetClassObject()
        {
            if(string.IsNullOrEmpty(m_strDllPath) || string.IsNullOrEmpty(m_strClassName))
            {
                return null;
            }

            m_assembly = Assembly.LoadFrom(m_strDllPath);
            classObject = m_assembly.CreateInstance(m_strClassName);
            
            return this;
        }

        public MethodInfo GetMethodInfo(string strMethodName)
        {
            if (string.IsNullOrEmpty(m_strDllPath) || string.IsNullOrEmpty(m_strClassName))
            {
                return null;
            }

            type = m_assembly.GetType(m_strClassName);
            return type.GetMethod(strMethodName);
        }

    }
}
