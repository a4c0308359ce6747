/*
 * Passes a container listing through two events. GetContainersAsync raises GetContainers with a
 * path, and GetContainersCompletedAsync raises GetContainersCompleted with the list of items
 * found. Each method runs its subscribers synchronously and does nothing when none are attached.
 */
using System;
using System.Windows;
using System.Windows.Browser;
using System.Windows.Controls;
using System.Collections.Generic;
using SysAdmin.Types;

namespace SysAdmin.Addons
{
    public class Containers
    {
        public Containers()
        {
        }

        public delegate void GetContainersEventHandler(String Path);
        public delegate void GetContainersCompletedEventHandler(List<ContainersListItem> lst);

        public event GetContainersEventHandler GetContainers;

        public event GetContainersCompletedEventHandler GetContainersCompleted;

        public void GetContainersAsync(String Path)
        {
            if (GetContainers != null)
            {
                GetContainers(Path);
            }
        }

        public void GetContainersCompletedAsync(List<ContainersListItem> lst)
        {
            if (GetContainersCompleted != null)
            {
                GetContainersCompleted(lst);
            }
        }
    }
}
