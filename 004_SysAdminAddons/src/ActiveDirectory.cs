/*
 * Passes a name lookup through two events. GetManageNameAsync raises GetManageName with a path,
 * and GetManageNameCompletedAsync raises GetManageNameCompleted with the resulting name. Despite
 * the Async suffix, both run their subscribers synchronously on the caller's thread, and both do
 * nothing when no one has subscribed.
 */
using System;
using System.Windows;
using System.Windows.Browser;
using System.Windows.Controls;
using SysAdmin.Types;

namespace SysAdmin.Addons
{
    public class ActiveDirectory
    {
        public ActiveDirectory()
        { 
        }

        public delegate void GetManageNameEventHandler(String Path);
        public delegate void GetManageNameCompletedEventHandler(String Name);

        public event GetManageNameEventHandler GetManageName;

        public event GetManageNameCompletedEventHandler GetManageNameCompleted;

        public void GetManageNameAsync(String Path)
        {
            if (GetManageName != null)
            {
                GetManageName(Path);
            }
        }

        public void GetManageNameCompletedAsync(String Name)
        {
            if (GetManageNameCompleted != null)
            {
                GetManageNameCompleted(Name);
            }
        }

    }
}
