/*
 * Relays command lifecycle notifications between processes over .NET Remoting IPC channels. A host
 * process calls RegisterServer to expose one REXAsyncCommand singleton at a fixed IPC address, and
 * other processes call RegisterClient to open their own channel, then reach that singleton through
 * ServerObject. Callers attach REXAsyncCommandClient objects with AddClient, and each Cmd method
 * wraps one CmdResult value in event args and calls Run on every attached client in list order.
 * Clients derive from MarshalByRefObject, so Run executes back in the process that created the
 * client, which is why both sides need a registered channel.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.Runtime.Remoting;
using System.Runtime.Remoting.Channels;
using System.Runtime.Remoting.Channels.Ipc;

using System.Security.Permissions;
using System.Security.Principal;
using System.Dynamic;

namespace Autodesk.REX.Framework
{
    /// <summary>
    /// Serializable lets remoting copy these args by value to clients in other processes, unlike
    /// the marshal-by-ref command and client objects.
    /// </summary>
    [Serializable]
    [SecurityPermissionAttribute(SecurityAction.Demand)]
    public class REXAsyncCommandEventArgs : EventArgs
    {
        public enum CmdResult { None, 
                                OK, 
                                Failed,
                                Cancelled,
                                WillStart,
                                Ended}

        public CmdResult Result;

        public REXAsyncCommandEventArgs(CmdResult result)
        {
            Result = result;
        }
    }

    [SecurityPermissionAttribute(SecurityAction.Demand)]
    public class REXAsyncCommand : MarshalByRefObject, IREXAsyncCommand
    {
        /// <summary>
        /// When this instance is the remoting singleton, all callers share this list, so a client
        /// added from one process is notified of commands raised from any other.
        /// </summary>
        public List<REXAsyncCommandClient> Clients = new List<REXAsyncCommandClient>();

        public void AddClient(REXAsyncCommandClient Client)
        {
            // A client already in the list is ignored, so adding it twice still gives one Run call
            // per notification.
            if(!Clients.Contains(Client))
            {
                Clients.Add(Client);
            }
        }

        public void RemoveClient(REXAsyncCommandClient Client)
        {
            if (Clients.Contains(Client))
            {
                Clients.Remove(Client);
            }
        }

        public void ClearClients()
        {
            Clients.Clear();
        }
        
        /// <summary>
        /// Sends None rather than OK; no method in this class sends OK.
        /// </summary>
        public virtual void RunCmd()
        {
            REXAsyncCommandEventArgs eventArgs = new REXAsyncCommandEventArgs(REXAsyncCommandEventArgs.CmdResult.None);
            RunClients(eventArgs);
        }

        public virtual void CmdFailed()
        {
            REXAsyncCommandEventArgs eventArgs = new REXAsyncCommandEventArgs(REXAsyncCommandEventArgs.CmdResult.Failed);
            RunClients(eventArgs);
        }

        public virtual void CmdCancelled()
        {
            REXAsyncCommandEventArgs eventArgs = new REXAsyncCommandEventArgs(REXAsyncCommandEventArgs.CmdResult.Cancelled);
            RunClients(eventArgs);
        }

        public virtual void CmdWillStart()
        {
            REXAsyncCommandEventArgs eventArgs = new REXAsyncCommandEventArgs(REXAsyncCommandEventArgs.CmdResult.WillStart);
            RunClients(eventArgs);
        }
        
        public virtual void CmdEnded()
        {
            REXAsyncCommandEventArgs eventArgs = new REXAsyncCommandEventArgs(REXAsyncCommandEventArgs.CmdResult.Ended);
            RunClients(eventArgs);
        }

        /// <summary>
        /// Sends the same Ended result as CmdEnded; it is a separate virtual member so derived
        /// classes can override the two paths differently.
        /// </summary>
        public virtual void CmdEndedDirect()
        {
            REXAsyncCommandEventArgs eventArgs = new REXAsyncCommandEventArgs(REXAsyncCommandEventArgs.CmdResult.Ended);
            RunClients(eventArgs);
        }

        /// <summary>
        /// Clients run one after another in the order they were added; an exception from one stops
        /// the loop before later clients. The list must not change while this runs, because List
        /// enumeration throws if it is modified.
        /// </summary>
        private void RunClients(REXAsyncCommandEventArgs eventArgs)
        {
            foreach (REXAsyncCommandClient Client in Clients)
            {
                Client.Run(eventArgs);
            }
        }
    }

    [SecurityPermissionAttribute(SecurityAction.Demand)]
    public class REXAsyncCommandClient : MarshalByRefObject
    {
        public String CommandName = "";
        public System.Collections.Generic.List<Object> Arguments = new System.Collections.Generic.List<Object>();
        /// <summary>
        /// Does nothing here; derived clients override it to react to the result in the args.
        /// </summary>
        public virtual void Run(REXAsyncCommandEventArgs eventArgs)
        {
            
        }
    }

    public static class REXAsyncCommandClientServer
    {
        /// <summary>
        /// Builds and registers an IPC channel whose pipe name is the given name, so the server's
        /// fixed name and each client's unique name give separate endpoints.
        /// </summary>
        public static IChannel RegisterChannel(string name)
        {
            var properties = new Hashtable();
            properties["name"] = name; // This will override channelName in constructor.
            properties["portName"] = name; // Needed to prevent port colisions.
            // Full filter level lets marshal-by-ref objects such as REXAsyncCommandClient be
            // passed as arguments and called back through the channel.
            properties["typeFilterLevel"] = "Full";
            // Limits pipe access to the account running this process.
            properties["authorizedGroup"] = WindowsIdentity.GetCurrent().Name;

            var providerProperties = new Hashtable();
            providerProperties["typeFilterLevel"] = "Full";

            var channel = new IpcChannel(
                            properties,
                            new BinaryClientFormatterSinkProvider(providerProperties, null),
                            new BinaryServerFormatterSinkProvider(providerProperties, null));

            // ChannelServices throws if a channel with the same name is already registered, so
            // each name can be registered once per application domain until it is unregistered.
            ChannelServices.RegisterChannel(channel, false);

            return channel;
        }

        public static IChannel RegisterServer()
        {
            var channel = RegisterChannel("REXAsyncCommandServer");

            // Singleton mode makes every remote caller share one REXAsyncCommand instance and
            // therefore one Clients list.
            RemotingConfiguration.RegisterWellKnownServiceType(
                    typeof(REXAsyncCommand),
                    "REXAsyncCommand",
                    WellKnownObjectMode.Singleton);

            return channel;
        }

        public static IChannel RegisterClient()
        {
            // A new GUID per call gives each client process a distinct channel and port name.
            var channel = RegisterChannel(Guid.NewGuid().ToString());
            return channel;
        }

        public static void UnregisterChannel(IChannel Channel)
        {
            ChannelServices.UnregisterChannel(Channel);
        }

        public static REXAsyncCommand ServerObject()
        {
            // GetObject returns a proxy without contacting the server; a missing server shows up
            // only on the first call through it.
            return (REXAsyncCommand)Activator.GetObject(
                                  typeof(REXAsyncCommand),
                                  "ipc://REXAsyncCommandServer/REXAsyncCommand");
        }

        public static REXAsyncCommand ServerASDObject()
        {
            return (REXAsyncCommand)Activator.GetObject(
                                  typeof(REXAsyncCommand),
                                  "ipc://localhost:7228/REXAsyncCommand");
        }
    }
}
