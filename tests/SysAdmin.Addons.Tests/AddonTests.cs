/*
 * Checks that the add-on facade and each service hub pass every request and every result to the
 * matching event, in call order and with the arguments unchanged. Each test builds one raise
 * delegate that calls all the hub's Async methods once. It runs that delegate twice. The first run
 * has no handlers, and passing shows that an event with no subscriber is skipped without throwing.
 * The second run has handlers that log into one shared list, and the list must match the expected
 * sequence entry for entry.
 */
using System;
using System.Collections.Generic;
using SysAdmin.Types;
using Xunit;

namespace SysAdmin.Addons.Tests
{
    /// <summary>
    /// The facade and its hubs: each request reaches the host's handler with its arguments, each
    /// Completed call reaches the add-on's handler with its result, and with no subscriber
    /// nothing happens.
    /// </summary>
    public class AddonTests
    {
        [Fact]
        public void FacadeRaisesBusyAndConfigEvents()
        {
            var addon = new Addon();
            // One delegate serves both runs, so the run without handlers and the run with handlers
            // make identical calls in identical order.
            Action raise = () =>
            {
                addon.AddonLoadBegin("Loading");
                addon.AddonLoadCompleted();
                addon.GetConfigAsync();
                addon.GetConfigCompletedAsync("<a/>");
                addon.SetConfigAsync("<b/>");
                addon.SetConfigCompletedAsync();
            };
            // No handlers are attached yet, so this run only has to finish without an exception.
            raise();

            // Every handler appends to this one list, so its order is the order in which the
            // events fired during the second run.
            var seen = new List<string>();
            addon.ShowAddonBusy += title => seen.Add("show " + title);
            addon.HideAddonBusy += () => seen.Add("hide");
            addon.GetConfig += () => seen.Add("get");
            addon.GetConfigCompleted += cfg => seen.Add("got " + cfg);
            addon.SetConfig += cfg => seen.Add("set " + cfg);
            addon.SetConfigCompleted += () => seen.Add("saved");

            // Logging happens before the Assert runs, so each event must reach its handler during
            // the call itself.
            raise();

            // Each facade call adds exactly one entry. The title reaches ShowAddonBusy, and each
            // config string reaches its own handler unchanged.
            Assert.Equal(new[] { "show Loading", "hide", "get", "got <a/>", "set <b/>", "saved" }, seen);
        }

        [Fact]
        public void ComputersHubCarriesRequestsAndResults()
        {
            var hub = new Computers();
            var list = new List<ComputersListItem>();
            var props = new ComputerProperties();
            var item = new ListItem();
            Action raise = () =>
            {
                // Two-argument requests log the concatenation of both arguments, so "vs" shows
                // both strings arrived, in order.
                hub.GetComputersAsync("v", "s");
                hub.GetComputersCompletedAsync(list);
                hub.GetComputerPropertiesAsync("g");
                hub.GetComputerPropertiesCompletedAsync(props);
                hub.SetComputerPropertiesAsync("g", props);
                hub.SetComputerPropertiesCompletedAsync();
                hub.DeleteComputerAsync("g");
                hub.DeleteComputerCompletedAsync();
                hub.IsOnlineAsync("pc");
                hub.IsOnlineCompletedAsync(item);
                hub.GetComputersCountAsync("n", "v");
                hub.GetComputersCountCompletedAsync(item);
            };
            // Run with no handlers: none of the twelve hub calls may throw.
            raise();

            var seen = new List<object>();
            hub.GetComputers += (v, s) => seen.Add(v + s);
            hub.GetComputersCompleted += l => seen.Add(l);
            hub.GetComputerProperties += g => seen.Add("props " + g);
            hub.GetComputerPropertiesCompleted += p => seen.Add(p);
            // Comparing with == checks that the handler got the same properties object that was
            // passed in. The boolean prints as "True" in the logged string.
            hub.SetComputerProperties += (g, p) => seen.Add("set " + g + (p == props));
            hub.SetComputerPropertiesCompleted += () => seen.Add("set");
            hub.DeleteComputer += g => seen.Add("delete " + g);
            hub.DeleteComputerCompleted += () => seen.Add("deleted");
            hub.IsOnline += n => seen.Add("online " + n);
            hub.IsOnlineCompleted += i => seen.Add(i);
            hub.GetComputersCount += (n, v) => seen.Add("count " + n + v);
            // This logs only whether the item passed to GetComputersCountCompletedAsync came
            // through, not the item itself.
            hub.GetComputersCountCompleted += i => seen.Add("counted " + (i == item));

            raise();

            // There are twelve entries, one for each call in raise, and each sits in the position
            // of its call.
            Assert.Equal(new object[] { "vs", list, "props g", props, "set gTrue", "set", "delete g", "deleted", "online pc", item, "count nv", "counted True" }, seen);
        }

        [Fact]
        public void UsersHubCarriesRequestsAndResults()
        {
            var hub = new Users();
            var list = new List<UsersListItem>();
            var props = new UserProperties();
            Action raise = () =>
            {
                hub.GetUsersAsync("v", "s");
                hub.GetUsersCompletedAsync(list);
                hub.GetUserPropertiesAsync("g");
                hub.GetUserPropertiesCompletedAsync(props);
                hub.SetUserPropertiesAsync("g", props);
                hub.SetUserPropertiesCompletedAsync();
                hub.CreateUserAsync("p", props, "pw");
                // The error value is an enum member, and the handler logs it as is, so the
                // expected entry is that same member.
                hub.CreateUserCompletedAsync(Users.CreateUserErrors.PasswordBad);
                hub.DeleteUserAsync("g");
                hub.DeleteUserCompletedAsync();
                hub.GetUsersCountAsync("v");
                // The count arrives as a plain number, and the expected entry 3 is compared with
                // the boxed handler value.
                hub.GetUsersCountCompletedAsync(3);
            };
            raise();

            var seen = new List<object>();
            hub.GetUsers += (v, s) => seen.Add(v + s);
            hub.GetUsersCompleted += l => seen.Add(l);
            hub.GetUserProperties += g => seen.Add("props " + g);
            hub.GetUserPropertiesCompleted += p => seen.Add(p);
            hub.SetUserProperties += (g, p) => seen.Add("set " + g + (p == props));
            hub.SetUserPropertiesCompleted += () => seen.Add("set");
            // Three arguments go into one string: the first value, True when the properties object
            // came through, then the password.
            hub.CreateUser += (p, u, pw) => seen.Add("create " + p + (u == props) + pw);
            hub.CreateUserCompleted += e => seen.Add(e);
            hub.DeleteUser += g => seen.Add("delete " + g);
            hub.DeleteUserCompleted += () => seen.Add("deleted");
            hub.GetUsersCount += v => seen.Add("count " + v);
            hub.GetUsersCountCompleted += i => seen.Add(i);

            raise();

            // The Users hub adds CreateUser and its error result to the same request and result
            // pattern the Computers hub uses.
            Assert.Equal(new object[] { "vs", list, "props g", props, "set gTrue", "set", "create pTruepw", Users.CreateUserErrors.PasswordBad, "delete g", "deleted", "count v", 3 }, seen);
        }

        [Fact]
        public void GroupsHubCarriesRequestsAndResults()
        {
            var hub = new Groups();
            var list = new List<GroupsListItem>();
            var props = new GroupProperties();
            Action raise = () =>
            {
                hub.GetGroupsAsync("v", "s");
                hub.GetGroupsCompletedAsync(list);
                hub.GetGroupPropertiesAsync("g");
                hub.GetGroupPropertiesCompletedAsync(props);
                hub.SetGroupPropertiesAsync("g", props);
                hub.SetGroupPropertiesCompletedAsync();
                hub.DeleteGroupAsync("g");
                hub.DeleteGroupCompletedAsync();
                hub.GetGroupsCountAsync("v");
                // The Groups count result is logged as is and must equal 2 in the expected
                // sequence.
                hub.GetGroupsCountCompletedAsync(2);
            };
            raise();

            var seen = new List<object>();
            hub.GetGroups += (v, s) => seen.Add(v + s);
            hub.GetGroupsCompleted += l => seen.Add(l);
            hub.GetGroupProperties += g => seen.Add("props " + g);
            hub.GetGroupPropertiesCompleted += p => seen.Add(p);
            hub.SetGroupProperties += (g, p) => seen.Add("set " + g + (p == props));
            hub.SetGroupPropertiesCompleted += () => seen.Add("set");
            hub.DeleteGroup += g => seen.Add("delete " + g);
            hub.DeleteGroupCompleted += () => seen.Add("deleted");
            hub.GetGroupsCount += v => seen.Add("count " + v);
            hub.GetGroupsCountCompleted += i => seen.Add(i);

            raise();

            Assert.Equal(new object[] { "vs", list, "props g", props, "set gTrue", "set", "delete g", "deleted", "count v", 2 }, seen);
        }

        [Fact]
        public void ContainersAndActiveDirectoryHubsCarryRequestsAndResults()
        {
            var containers = new Containers();
            var directory = new ActiveDirectory();
            var list = new List<ContainersListItem>();
            Action raise = () =>
            {
                // Containers and ActiveDirectory are two separate hubs, but both log into one
                // list, so the expected order interleaves them as raise calls them.
                containers.GetContainersAsync("LDAP://DC=example,DC=local");
                containers.GetContainersCompletedAsync(list);
                directory.GetManageNameAsync("CN=John Smith");
                directory.GetManageNameCompletedAsync("John Smith");
            };
            raise();

            var seen = new List<object>();
            containers.GetContainers += p => seen.Add(p);
            containers.GetContainersCompleted += l => seen.Add(l);
            directory.GetManageName += p => seen.Add(p);
            directory.GetManageNameCompleted += n => seen.Add(n);

            raise();

            // Each path and name string must come out exactly as it went in.
            Assert.Equal(new object[] { "LDAP://DC=example,DC=local", list, "CN=John Smith", "John Smith" }, seen);
        }

        [Fact]
        public void WmiHubCarriesRequestsAndResults()
        {
            var hub = new WMI();
            var names = new List<string> { "Caption" };
            var items = new List<ListItem>();
            var devices = new List<List<ListItem>>();
            Action raise = () =>
            {
                // The query is passed as a whole string and the property names as a list. Only the
                // list's identity is checked below.
                hub.GetPropertiesAsync("pc", "SELECT * FROM Win32_OperatingSystem", names);
                hub.GetPropertiesCompletedAsync(items);
                hub.LoadValueAsync("pc", "Win32_Processor", "LoadPercentage");
                hub.LoadValueCompletedAsync(42);
                hub.GetHardwareAsync("pc", "Win32_LogicalDisk");
                hub.GetHardwareCompletedAsync(devices);
            };
            raise();

            var seen = new List<object>();
            // The list is compared with ==, so the handler must receive the very list object
            // passed to GetPropertiesAsync.
            hub.GetProperties += (c, q, p) => seen.Add(c + q + (p == names));
            hub.GetPropertiesCompleted += l => seen.Add(l);
            hub.LoadValue += (c, t, n) => seen.Add(c + t + n);
            // The logged value is boxed with the handler parameter's own type.
            hub.LoadValueCompleted += v => seen.Add(v);
            hub.GetHardware += (c, d) => seen.Add(c + d);
            hub.GetHardwareCompleted += l => seen.Add(l);

            raise();

            // The entry is 42L because LoadValueCompleted delivers a long. A boxed long does not
            // equal a boxed int, so a plain 42 here would fail.
            Assert.Equal(new object[] { "pcSELECT * FROM Win32_OperatingSystemTrue", items, "pcWin32_ProcessorLoadPercentage", 42L, "pcWin32_LogicalDisk", devices }, seen);
        }
    }
}
