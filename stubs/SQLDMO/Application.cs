// Stand-in for the SQL-DMO Application coclass with its ServerGroups, ServerGroup,
// RegisteredServers and RegisteredServer objects: one server group holding the servers named by
// the app setting "SQLDMO.RegisteredServers" or else the environment variable
// CODELIB_SQLDMO_SERVERS (names separated by ';'), by default the local SQL Server stand-in
// "127.0.0.1,1433". Only the members the program calls do work.
using System;
using System.Collections;
using System.Collections.Generic;
using System.Configuration;
using System.Linq;

namespace CodeLib.SQLDMO
{
	public class Application : _Application
	{
		private ServerGroupList groups;

		public ServerGroups ServerGroups
		{
			get
			{
				if (groups == null)
				{
					string names = ConfigurationManager.AppSettings["SQLDMO.RegisteredServers"] ?? Environment.GetEnvironmentVariable("CODELIB_SQLDMO_SERVERS") ?? "127.0.0.1,1433";
					groups = new ServerGroupList(new ServerGroup(names.Split(new[] { ';' }, StringSplitOptions.RemoveEmptyEntries).Select(n => new RegisteredServer(n.Trim()))));
				}
				return groups;
			}
		}

		/// <summary>Lets go of the lists read; the next ServerGroups reads the setting again.</summary>
		public void Quit() { groups = null; }

		/// <summary>
		/// Throws here, where SQL-DMO's ListAvailableSQLServers returns the names of the SQL Server
		/// instances it finds on the network.
		/// </summary>
		public NameList ListAvailableSQLServers() { throw new NotSupportedException(); }
		_Application _Application.Application { get { throw new NotSupportedException(); } }
		public int BlockingTimeout { get { throw new NotSupportedException(); } set { throw new NotSupportedException(); } }
		public string FullName { get { throw new NotSupportedException(); } }
		public string GroupRegistrationServer { get { throw new NotSupportedException(); } set { throw new NotSupportedException(); } }
		public int GroupRegistrationVersion { get { throw new NotSupportedException(); } }
		public string Name { get { throw new NotSupportedException(); } }
		public string ODBCVersionString { get { throw new NotSupportedException(); } }
		public _IVSQLDMOStdObject Parent { get { throw new NotSupportedException(); } }
		public Properties Properties { get { throw new NotSupportedException(); } }
		public SQLServers SQLServers { get { throw new NotSupportedException(); } }
		public SQLDMO_OBJECT_TYPE TypeOf { get { throw new NotSupportedException(); } }
		public bool UseCurrentUserServerGroups { get { throw new NotSupportedException(); } set { throw new NotSupportedException(); } }
		public int UserData { get { throw new NotSupportedException(); } set { throw new NotSupportedException(); } }
		public int VersionBuild { get { throw new NotSupportedException(); } }
		public int VersionMajor { get { throw new NotSupportedException(); } }
		public int VersionMinor { get { throw new NotSupportedException(); } }
	}

	public class ServerGroup : _ServerGroup
	{
		private readonly RegisteredServerList servers;

		public ServerGroup(IEnumerable<RegisteredServer> registered)
		{
			servers = new RegisteredServerList(registered);
		}

		public RegisteredServers RegisteredServers { get { return servers; } }
	}

	public class RegisteredServer : _RegisteredServer
	{
		public RegisteredServer(string name) { Name = name; }

		public string Name { get; set; }

		public void Remove() { throw new NotSupportedException(); }
		public _Application Application { get { throw new NotSupportedException(); } }
		public string Login { get { throw new NotSupportedException(); } set { throw new NotSupportedException(); } }
		public _IVSQLDMOStdObject Parent { get { throw new NotSupportedException(); } }
		public string Password { get { throw new NotSupportedException(); } set { throw new NotSupportedException(); } }
		public int PersistFlags { get { throw new NotSupportedException(); } set { throw new NotSupportedException(); } }
		public Properties Properties { get { throw new NotSupportedException(); } }
		public bool SaLogin { get { throw new NotSupportedException(); } }
		public SQLDMO_OBJECT_TYPE TypeOf { get { throw new NotSupportedException(); } }
		public int UserData { get { throw new NotSupportedException(); } set { throw new NotSupportedException(); } }
		public int UseTrustedConnection { get { throw new NotSupportedException(); } set { throw new NotSupportedException(); } }
		public int VersionMajor { get { throw new NotSupportedException(); } }
		public int VersionMinor { get { throw new NotSupportedException(); } }
	}

	internal class ServerGroupList : ServerGroups
	{
		private readonly List<ServerGroup> items;

		public ServerGroupList(params ServerGroup[] groups) { items = groups.ToList(); }

		public IEnumerator GetEnumerator() { return items.GetEnumerator(); }
		public int Count { get { return items.Count; } }

		/// <summary>
		/// Item throws here and in RegisteredServerList, where the SQL-DMO collections return a
		/// member by its name or its position; only enumeration and Count work.
		/// </summary>
		public _ServerGroup Item(object ItemIndex) { throw new NotSupportedException(); }
		public void Add(_ServerGroup Object) { throw new NotSupportedException(); }
		public void Remove(object Index) { throw new NotSupportedException(); }
		public void Refresh(object ReleaseMemberObjects) { throw new NotSupportedException(); }
		public object _NewEnum { get { throw new NotSupportedException(); } }
		public _Application Application { get { throw new NotSupportedException(); } }
		public _IVSQLDMOStdObject Parent { get { throw new NotSupportedException(); } }
		public SQLDMO_OBJECT_TYPE TypeOf { get { throw new NotSupportedException(); } }
		public int UserData { get { throw new NotSupportedException(); } set { throw new NotSupportedException(); } }
	}

	internal class RegisteredServerList : RegisteredServers
	{
		private readonly List<RegisteredServer> items;

		public RegisteredServerList(IEnumerable<RegisteredServer> servers) { items = servers.ToList(); }

		public IEnumerator GetEnumerator() { return items.GetEnumerator(); }
		public int Count { get { return items.Count; } }

		public _RegisteredServer Item(object ItemIndex) { throw new NotSupportedException(); }
		public void Add(_RegisteredServer Object) { throw new NotSupportedException(); }
		public void Remove(object Index) { throw new NotSupportedException(); }
		public void Refresh(object ReleaseMemberObjects) { throw new NotSupportedException(); }
		public object _NewEnum { get { throw new NotSupportedException(); } }
		public _Application Application { get { throw new NotSupportedException(); } }
		public _IVSQLDMOStdObject Parent { get { throw new NotSupportedException(); } }
		public SQLDMO_OBJECT_TYPE TypeOf { get { throw new NotSupportedException(); } }
		public int UserData { get { throw new NotSupportedException(); } set { throw new NotSupportedException(); } }
	}
}
