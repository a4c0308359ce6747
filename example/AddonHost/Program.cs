// Plays the host of an add-on for one request: the add-on asks for the users through the Addon
// facade, the host lists them from the directory and hands them back, and the add-on prints them.
using System;
using System.Collections.Generic;
using SysAdmin.Addons;

namespace SysAdmin.Examples
{
    internal static class Program
    {
        private static void Main()
        {
            var addon = new Addon();

            // The host's part: answer GetUsers from the directory with the add-on SDK's list items.
            addon.Users.GetUsers += (value, sort) =>
            {
                var users = new List<Types.UsersListItem>();
                foreach (AD.UsersListItem found in new AD.Users().List(value, sort))
                {
                    users.Add(new Types.UsersListItem
                    {
                        Name = found.Name,
                        AccountName = found.AccountName,
                        Path = found.Path,
                        Guid = found.Guid,
                        DisplayName = found.DisplayName,
                        UserAccountInt = found.UserAccountInt,
                        Manager = found.Manager,
                        Description = found.Description,
                        Title = found.Title,
                        Department = found.Department
                    });
                }
                addon.Users.GetUsersCompletedAsync(users);
            };

            // The add-on's part: print the names it receives.
            addon.Users.GetUsersCompleted += users =>
            {
                foreach (Types.UsersListItem user in users)
                {
                    Console.WriteLine(user.Name);
                }
            };

            addon.Users.GetUsersAsync("(&(objectCategory=person)(objectClass=user))", "CN");
        }
    }
}
