/*
 * Pairs a request event with a completion event for each user operation: listing, counting,
 * reading, saving, creating and deleting. The class does no work of its own. Each *Async method
 * only invokes whichever handlers are subscribed to the matching private delegate field. One party
 * subscribes to the request events and another to the completion events. Handlers must be attached
 * before a call is made, because a call that finds no subscriber is silently dropped, not queued.
 */
using System;
using System.Collections.Generic;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Documents;
using System.Windows.Ink;
using System.Windows.Media.Animation;
using System.Windows.Shapes;
using SysAdmin.Types;

namespace SysAdmin.Addons
{
    public class Users
    {
        #region Enumerators

        /// <summary>
        /// Result code carried by CreateUserCompletedAsync to its handlers; this class never picks
        /// a value itself, it only forwards what the caller passes in.
        /// </summary>
        public enum CreateUserErrors
        {
            None,
            UserExists,
            PasswordBad,
            Other
        }

        #endregion

        #region Delegates

        /// <summary>
        /// Value and Sort are passed through unchanged, so their meaning is defined entirely by
        /// whatever handler subscribes to GetUsers.
        /// </summary>
        public delegate void GetUsersEventHandler(string Value, string Sort);

        public delegate void GetUsersCompletedEventHandler(List<UsersListItem> lst);

        public delegate void GetUserPropertiesEventHandler(string Guid);

        public delegate void GetUserPropertiesCompletedEventHandler(UserProperties up);

        public delegate void SetUserPropertiesEventHandler(string Guid, UserProperties up);

        public delegate void SetUserPropertiesCompletedEventHandler();

        public delegate void CreateUserEventHandler(string Path, UserProperties up, string Password);

        public delegate void CreateUserCompletedEventHandler(CreateUserErrors err);

        public delegate void DeleteUserEventHandler(string Guid);

        public delegate void DeleteUserCompletedEventHandler();

        public delegate void GetUsersCountEventHandler(string Value);

        public delegate void GetUsersCountCompletedEventHandler(int i);

        #endregion

        #region Events

        /// <summary>
        /// Each event stores its handlers in a private multicast delegate field, so outside code
        /// can only subscribe or unsubscribe. Only this class can raise the event, through the
        /// matching *Async method. Adding the same handler twice makes it run twice, and removing
        /// it takes off one occurrence.
        /// </summary>
        private GetUsersEventHandler GetUsersEvent;
        public event GetUsersEventHandler GetUsers
        {
            add { GetUsersEvent += value; }
            remove { GetUsersEvent -= value; }
        }

        private GetUsersCompletedEventHandler GetUsersCompletedEvent;
        public event GetUsersCompletedEventHandler GetUsersCompleted
        {
            add { GetUsersCompletedEvent += value; }
            remove { GetUsersCompletedEvent -= value; }
        }

        private GetUserPropertiesEventHandler GetUserPropertiesEvent;
        public event GetUserPropertiesEventHandler GetUserProperties
        {
            add { GetUserPropertiesEvent += value; }
            remove { GetUserPropertiesEvent -= value; }
        }

        private GetUserPropertiesCompletedEventHandler GetUserPropertiesCompletedEvent;
        public event GetUserPropertiesCompletedEventHandler GetUserPropertiesCompleted
        {
            add { GetUserPropertiesCompletedEvent += value; }
            remove { GetUserPropertiesCompletedEvent -= value; }
        }

        private SetUserPropertiesEventHandler SetUserPropertiesEvent;
        public event SetUserPropertiesEventHandler SetUserProperties
        {
            add { SetUserPropertiesEvent += value; }
            remove { SetUserPropertiesEvent -= value; }
        }

        private SetUserPropertiesCompletedEventHandler SetUserPropertiesCompletedEvent;
        public event SetUserPropertiesCompletedEventHandler SetUserPropertiesCompleted
        {
            add { SetUserPropertiesCompletedEvent += value; }
            remove { SetUserPropertiesCompletedEvent -= value; }
        }

        private CreateUserEventHandler CreateUserEvent;
        public event CreateUserEventHandler CreateUser
        {
            add { CreateUserEvent += value; }
            remove { CreateUserEvent -= value; }
        }

        private CreateUserCompletedEventHandler CreateUserCompletedEvent;
        public event CreateUserCompletedEventHandler CreateUserCompleted
        {
            add { CreateUserCompletedEvent += value; }
            remove { CreateUserCompletedEvent -= value; }
        }

        private DeleteUserEventHandler DeleteUserEvent;
        public event DeleteUserEventHandler DeleteUser
        {
            add { DeleteUserEvent += value; }
            remove { DeleteUserEvent -= value; }
        }

        private DeleteUserCompletedEventHandler DeleteUserCompletedEvent;
        public event DeleteUserCompletedEventHandler DeleteUserCompleted
        {
            add { DeleteUserCompletedEvent += value; }
            remove { DeleteUserCompletedEvent -= value; }
        }

        private GetUsersCountEventHandler GetUsersCountEvent;
        public event GetUsersCountEventHandler GetUsersCount
        {
            add { GetUsersCountEvent += value; }
            remove { GetUsersCountEvent -= value; }
        }

        private GetUsersCountCompletedEventHandler GetUsersCountCompletedEvent;
        public event GetUsersCountCompletedEventHandler GetUsersCountCompleted
        {
            add { GetUsersCountCompletedEvent += value; }
            remove { GetUsersCountCompletedEvent -= value; }
        }

        #endregion

        #region Async Calls

        /// <summary>
        /// Despite the name, every subscribed handler runs synchronously on the calling thread, in
        /// subscription order, before this method returns. If a handler throws, the handlers after
        /// it are skipped and the exception reaches the caller.
        /// </summary>
        public void GetUsersAsync(string Value, string Sort)
        {
            if (GetUsersEvent != null)
            {
                GetUsersEvent(Value, Sort);
            }
        }

        /// <summary>
        /// The same list reference goes to every handler, so a handler that changes the list
        /// changes what later handlers receive.
        /// </summary>
        public void GetUsersCompletedAsync(List<UsersListItem> lst)
        {
            if (GetUsersCompletedEvent != null)
            {
                GetUsersCompletedEvent(lst);
            }
        }

        public void GetUserPropertiesAsync(string Guid)
        {
            if (GetUserPropertiesEvent != null)
            {
                GetUserPropertiesEvent(Guid);
            }
        }

        public void GetUserPropertiesCompletedAsync(UserProperties up)
        {
            if (GetUserPropertiesCompletedEvent != null)
            {
                GetUserPropertiesCompletedEvent(up);
            }
        }

        public void SetUserPropertiesAsync(string Guid, UserProperties up)
        {
            if (SetUserPropertiesEvent != null)
            {
                SetUserPropertiesEvent(Guid, up);
            }
        }

        public void SetUserPropertiesCompletedAsync()
        {
            if (SetUserPropertiesCompletedEvent != null)
            {
                SetUserPropertiesCompletedEvent();
            }
        }

        /// <summary>
        /// The password is handed as a plain string to every CreateUser subscriber, unchanged.
        /// </summary>
        public void CreateUserAsync(string Path, UserProperties up, string Password)
        {
            if (CreateUserEvent != null)
            {
                CreateUserEvent(Path, up, Password);
            }
        }

        /// <summary>
        /// Forwards err as given; with no subscriber the outcome of the create request goes
        /// unreported.
        /// </summary>
        public void CreateUserCompletedAsync(CreateUserErrors err)
        {
            if (CreateUserCompletedEvent != null)
            {
                CreateUserCompletedEvent(err);
            }
        }

        public void DeleteUserAsync(string Guid)
        {
            if (DeleteUserEvent != null)
            {
                DeleteUserEvent(Guid);
            }
        }

        public void DeleteUserCompletedAsync()
        {
            if (DeleteUserCompletedEvent != null)
            {
                DeleteUserCompletedEvent();
            }
        }

        public void GetUsersCountAsync(string Value)
        {
            if (GetUsersCountEvent != null)
            {
                GetUsersCountEvent(Value);
            }
        }

        /// <summary>
        /// The count is forwarded without any range check, so a negative or zero value reaches
        /// handlers as is.
        /// </summary>
        public void GetUsersCountCompletedAsync(int i)
        {
            if (GetUsersCountCompletedEvent != null)
            {
                GetUsersCountCompletedEvent(i);
            }
        }
        #endregion
    }
}
