/*
 * Mirrors the computer operations for groups, as request events raised by the XxxAsync methods and
 * completion events raised by the XxxCompletedAsync methods. The operations are listing by value
 * and sort order, reading and writing properties by guid, deleting by guid, and counting. No state
 * is kept between a request and its completion. A method called with no subscriber attached
 * returns without effect, and subscribers run synchronously on the caller's thread.
 */
using System;
using System.Windows;
using System.Windows.Browser;
using System.Windows.Controls;
using System.Collections.Generic;
using SysAdmin.Types;

namespace SysAdmin.Addons
{
    public class Groups
    {
        public Groups()
        { 
        }

        public delegate void GetGroupsEventHandler(String Value, String Sort);
        public delegate void GetGroupsCompletedEventHandler(List<GroupsListItem> lst);

        public event GetGroupsEventHandler GetGroups;

        public event GetGroupsCompletedEventHandler GetGroupsCompleted;

        /// <summary>
        /// Value and Sort reach subscribers unchanged; an empty or null string is passed on as it
        /// is.
        /// </summary>
        public void GetGroupsAsync(String Value, String Sort)
        {
            if (GetGroups != null)
            {
                GetGroups(Value, Sort);
            }
        }

        public void GetGroupsCompletedAsync(List<GroupsListItem> lst)
        {
            if (GetGroupsCompleted != null)
            {
                GetGroupsCompleted(lst);
            }
        }

        public delegate void GetGroupPropertiesEventHandler(String Guid);
        public delegate void GetGroupPropertiesCompletedEventHandler(GroupProperties gp);

        public event GetGroupPropertiesEventHandler GetGroupProperties;

        public event GetGroupPropertiesCompletedEventHandler GetGroupPropertiesCompleted;

        public void GetGroupPropertiesAsync(String Guid)
        {
            if (GetGroupProperties != null)
            {
                GetGroupProperties(Guid);
            }
        }

        public void GetGroupPropertiesCompletedAsync(GroupProperties gp)
        {
            if (GetGroupPropertiesCompleted != null)
            {
                GetGroupPropertiesCompleted(gp);
            }
        }

        public delegate void SetGroupPropertiesEventHandler(String Guid, GroupProperties gp);
        public delegate void SetGroupPropertiesCompletedEventHandler();

        public event SetGroupPropertiesEventHandler SetGroupProperties;

        public event SetGroupPropertiesCompletedEventHandler SetGroupPropertiesCompleted;

        /// <summary>
        /// The guid identifies which group to write, in the same form that GetGroupPropertiesAsync
        /// and DeleteGroupAsync use.
        /// </summary>
        public void SetGroupPropertiesAsync(String Guid, GroupProperties gp)
        {
            if (SetGroupProperties != null)
            {
                SetGroupProperties(Guid, gp);
            }
        }

        /// <summary>
        /// This completion and DeleteGroupCompleted carry no arguments, so no result or error for
        /// the write or the delete travels back through them.
        /// </summary>
        public void SetGroupPropertiesCompletedAsync()
        {
            if (SetGroupPropertiesCompleted != null)
            {
                SetGroupPropertiesCompleted();
            }
        }

        public delegate void DeleteGroupEventHandler(String Guid);
        public delegate void DeleteGroupCompletedEventHandler();

        public event DeleteGroupEventHandler DeleteGroup;

        public event DeleteGroupCompletedEventHandler DeleteGroupCompleted;

        /// <summary>
        /// If a DeleteGroup subscriber throws, the exception reaches the caller of
        /// DeleteGroupAsync, and any subscribers after it are not invoked.
        /// </summary>
        public void DeleteGroupAsync(String Guid)
        {
            if (DeleteGroup != null)
            {
                DeleteGroup(Guid);
            }
        }

        public void DeleteGroupCompletedAsync()
        {
            if (DeleteGroupCompleted != null)
            {
                DeleteGroupCompleted();
            }
        }

        /// <summary>
        /// The count request takes only a filter value, and the answer comes back as a plain int
        /// through GetGroupsCountCompletedAsync. The computer count, by contrast, returns a
        /// ListItem.
        /// </summary>
        public delegate void GetGroupsCountEventHandler(String Value);
        public delegate void GetGroupsCountCompletedEventHandler(int i);

        public event GetGroupsCountEventHandler GetGroupsCount;

        public event GetGroupsCountCompletedEventHandler GetGroupsCountCompleted;

        public void GetGroupsCountAsync(String Value)
        {
            if (GetGroupsCount != null)
            {
                GetGroupsCount(Value);
            }
        }

        public void GetGroupsCountCompletedAsync(int i)
        {
            if (GetGroupsCountCompleted != null)
            {
                GetGroupsCountCompleted(i);
            }
        }
    }
}
