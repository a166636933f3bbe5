/*
 * Provides the base for a JSTP endpoint. Listen opens a server socket, and ConnectionLoop reads
 * raw strings, parses them and dispatches each one by its "type" field to a processer. Outbound
 * calls (Invoke, Output and PostMessage) open a fresh connection per message and register it in
 * Connections under its id. This lets an incoming response or over message find the waiting
 * connection through GetConnection. Subclasses supply Service to handle incoming requests.
 */
using System;
using System.Collections.Generic;
using System.Collections.Concurrent;
using System.Threading.Tasks;

using Nano.Ext.Logs;
using Nano.Json;
using Sync.Common;
using Sync.Threadings;

namespace Sync.IPC.Jstp
{
	public abstract class JstpHost : ProcesserBox
	{
		/// <summary>
		/// Maps a message id to its outgoing connection. Entries are added in Connect and removed
		/// when the exchange ends or in Close.
		/// </summary>
		public ConcurrentDictionary<string,JstpConnection> Connections;
		public JstpType Type;
		public abstract void Service(JsonRequest req, JsonResponse resp);
		public string Name{ get; }
		public IIJstpServerSocket Socket { get; protected set; }
		public JstpHost (string name, JstpType type)
		{
			Name = name;
			Connections = new ConcurrentDictionary<string, JstpConnection> ();
			Type = type;
		}

		public void Listen(bool async=true)
		{
			Socket = JstpFactory.CreateServerSocket (Name, 1 ,Type);
			if (async) {
				//for long connection loop.
				Task.Factory.StartNew (ConnectionLoop, Socket);
					return;
			}
			ConnectionLoop (Socket);
		}

		public bool IsListenning()
		{
			return Socket != null && Socket.IsClosed == false;
		}

		private void ConnectionLoop(object o )
		{
			var S = o as IIJstpServerSocket;
			try{
				S.Bind ();
			}
			catch(Exception ex){
				Log.e( "[socket bind failed]:{0}" ,ex.ToString() );
				// A bind failure is logged and the loop ends without listening.
				return;
			}
			// The loop stops once Socket is closed or set to null. A null from Receive, which
			// means a failed read, is skipped.
			while( IsListenning() ){
				var req = S.Receive ();
				if (req != null)
					Accept (req);
				
			}
		}

		private void Accept(string data)
		{
			try{
				var req = JNode.Parse( data);
				var prcs = CreateProcesser (req);
				prcs.Enter();
			}
			catch(Exception ex){
				Log.e( ex,  "[Jstp] Host Accept failed: {0}" ,data );
			}
		}

		/// <summary>
		/// Sends a request and blocks until the matching response arrives or the timeout runs out.
		/// </summary>
		public JNode Invoke(string host, string action, JNode data = default(JNode), int timeout=30000, string id = null, JstpCollection col = null)
		{
			long begin = DateTime.UtcNow.Ticks;
			if( id == null )
				id = Guid.NewGuid ().ToString ();

			var cnn = Connect (id, host, timeout);
			bool wait = false;
			Log.ad( "Jstp", "Inovke {0} Connected to {1}",  action, host  );
			try{
				var msg = MakeRequest(cnn.Id, action, data, col );
				cnn.Send (msg);

				long escape = DateTime.UtcNow.Ticks - begin;
				// Ticks are 100 ns units. For example, timeout 30000 with 200 ms already spent
				// connecting and sending leaves 29800 ms for the wait.
				int pending = timeout - (int)new TimeSpan(escape).TotalMilliseconds;

				WaitResponse ( cnn, pending );

				var ret = cnn.Data ;
				// A response with wait set to true makes the finally block close with notify. That
				// goes through Host.Close, which sends an over message and removes the entry
				// itself, while without wait the entry is removed right here.
				if (ret ["wait"].IsBoolean)
					wait = (bool)ret ["wait"];
				return cnn.Data;
			}
			catch (Exception ex) {
				Log.d( ex,  "[Jstp] Invoe jstp://{0}/{1}?p={2}, to={3} Failed"
					,host, action, data, timeout );
				cnn.Close( wait );
				throw;
			}
			finally{
				cnn.Close( wait );
				if ( !wait ) {
					JstpConnection removed;
					Connections.TryRemove( cnn.Id, out removed );
				}
				Log.ad( "Jstp", " Inovke {0} Closed to {1}", action, host  );
			}
		}

		/// <summary>
		/// Sends a response to a peer. When wait is true, it blocks for the peer's next message on
		/// the same id within the remaining time.
		/// </summary>
		public void Output(string host, string id, string stat, JNode data, string message, int timeout, bool wait = false, JstpCollection collection = null )
		{
			long begin = DateTime.UtcNow.Ticks ;
			var cnn = Connect (id, host, timeout);
			try{
				Log.ad( "Jstp", " Output {0} Connected to {1}", id, host );
				var ret = MakeResponse (id, stat, data, message, wait, collection);
				cnn.Send ( ret );
				if ( wait ) {
					long escape = DateTime.UtcNow.Ticks - begin;
					int pending = timeout - (int)new TimeSpan(escape).TotalMilliseconds;
					WaitResponse ( cnn, pending );
				}
			}
			catch (Exception ex) {
				Log.w( ex,  "[Jstp] Output jstp://{0}/{1}?c={2}&d={3}, to={4} Failed"
					,host,id,stat,data, timeout );
				cnn.Close( false );
				throw ex;
			}
			finally{
				Log.ad( "Jstp", " Output {0} Close to {1}", id, host );
				cnn.Close ( false );
				JstpConnection removed;
				Connections.TryRemove( cnn.Id, out removed );
			}

		}
		/// <summary>
		/// Sends a message built by MakeSimple, which has no type field, so the receiver dispatches
		/// it to SimpleProcesser. No reply is awaited.
		/// </summary>
		public void PostMessage(string host, string action, JNode data = default(JNode), int timeout=30000, string id = null, JstpCollection collection = null)
		{
			long begin = DateTime.UtcNow.Ticks;
			if( id == null )
				id = Guid.NewGuid ().ToString ();

			var cnn = Connect (id, host, timeout);
			bool wait = false;
			Log.ad( "Jstp", "Inovke {0} Connected to {1}",  action, host  );
			try{
				var msg = MakeSimple( cnn.Id, action, data, collection );
				cnn.Send (msg);
			}
			catch (Exception ex) {
				Log.d( ex,  "[Jstp] Invoe jstp://{0}/{1}?p={2}, to={3} Failed"
					,host, action, data, timeout );
				throw;
			}
			finally{
				cnn.Close( wait );
				if ( !wait ) {
					JstpConnection removed;
					Connections.TryRemove( cnn.Id, out removed );
				}
				Log.ad( "Jstp", " Inovke {0} Closed to {1}", action, host  );
			}
		}
		/// <summary>
		/// Opens a new connection with a 1-second limit to send the over message. A failure is only
		/// logged, and the entry is removed from Connections in every case.
		/// </summary>
		public void Close(JstpConnection cnn)
		{
			try{
				var msg = MakeOver ( cnn.Id );
				if ( cnn.Connect( 1000 ) ){
					Log.ad( "Jstp", " Over {0} sent...", cnn.Id );
					cnn.Send ( msg );
				}
				else {
					Log.ad( "Jstp", " Over {0} skeep.", cnn.Id );
				}
			}
			catch(Exception ex)
			{
				Log.e( ex, "[Jstp] Over {0} failed.", cnn.Id );
			}
			finally{
				Connections.TryRemove( cnn.Id, out cnn);
			}
		}

		public JNode MakeRequest(string id, string action, JNode data, JstpCollection collection )
		{
			// Undefined data becomes JSON null so the data field is still written.
			data = data.IsUndefined? JNode.Null : data;
			var req = JNode.Create (new {
				type = "request",
				from = this.Name,
				id = id,
				action = action,
				data = data,
			});
			if (collection != null) {
				foreach (var f in collection) {
					req.TryAdd ( f.Name, f.Value );
				}
			}
			return req; 
			
		}
		public JNode MakeResponse(string id , string stat, JNode data, string message, bool wait, JstpCollection collection)
		{
			data = data.IsUndefined ? JNode.Null : data;
			var resp =  JNode.Create( new {
				type = "response",
				from = this.Name,
				id = id,
				stat = stat,
				data = data,
				message = message,
				wait = wait
			} );

			if (collection != null) {
				foreach (var f in collection) {
					resp.TryAdd( f.Name, f.Value );
				}
			}
			return resp; 
		}

		public JNode MakeOver( string id )
		{
			return JNode.Create( new {
				type = "over",
				from = Name,
				id = id
			});
		}
		/// <summary>
		/// Leaves out the type field, which makes CreateProcesser on the receiving side pick
		/// SimpleProcesser.
		/// </summary>
		public JNode MakeSimple(string id, string action, JNode data, JstpCollection collection )
		{
			data = data.IsUndefined? JNode.Null : data;
			var req = JNode.Create (new {
				from = this.Name,
				id = id,
				action = action,
				data = data,
			});
			if (collection != null) {
				foreach (var f in collection) {
					req.TryAdd ( f.Name, f.Value );
				}
			}
			return req; 
		}

		public JstpConnection GetConnection(string id, bool verify = true)
		{
			JstpConnection cnn;
			var ret = Connections.TryGetValue ( id, out cnn );
			// When verify is false, an unknown id returns null instead of failing the check.
			G.Verify( ret | !verify, "JSTP_ERR_SERVER_EXCEPTION" );
			return cnn;
		}
		/// <summary>
		/// Fails through G.Verify if the socket cannot connect in time or the id is already in
		/// Connections. In both cases the new connection is closed before the exception propagates.
		/// </summary>
		public JstpConnection Connect(string id, string host, int timeout)
		{
			var cnn = JstpFactory.CreateConnection ( this, id, host, Type );
			try{
				var ret = cnn.Connect ( timeout );
				G.Verify( ret, "JSTP_ERR_CONNECTION_TIMEOUT" );
				ret = Connections.TryAdd ( cnn.Id, cnn );
				G.Verify ( ret, "JSTP_ERR_CONNECTION_EXISTS" );
			}
			catch {
				cnn.Close( false );
				throw;
			}
			return cnn;
		}
		private void WaitResponse(JstpConnection cnn, int timeout)
		{
			var ret = cnn.Wait ( timeout );
			G.Verify( ret, "JSTP_ERR_CONNECTION_TIMEOUT" );
		}

		private JstpProccesser CreateProcesser(JNode req)
		{
			JNode type;
			var ret = req.TryGet( "type", out type );
			if ( ret ) {

				// Any type other than request or response, including "over", goes to
				// OverProcesser. Messages without a type go to SimpleProcesser.
				switch ( (string) type ) {
					case "request":
						return new Procs.ServiceProcesser (this, req);
					case "response":
						return new Procs.ReceiveProcesser (this, req);
					default:
						return new Procs.OverProcesser ( this, req );

				}
			}
			return new Procs.SimpleProcesser ( this,  req );
		}
	}
}
