/*
 * Shows measurement records as markers on a GMap.NET map with Google tiles, sorting each record
 * into one of eight category overlays plus a hidden overlay that holds all of them. Callers fill
 * the private Markers list through AddMarker or empty it with ClearMarker, then call updateMap or
 * setRoadmap, which rebuild every overlay from that list and apply the proxy typed into the
 * control. Clicking a legend picture or its label shows or hides that category's overlay without
 * rebuilding any markers. The proxy server, port and user boxes are filled from GeneralSettings in
 * Init and written back when each box loses focus, and Resize lays the legend and proxy boxes out
 * left to right in one row.
 */
using System;
using System.Collections.Generic;
using System.Drawing;
using GMap.NET;
using GMap.NET.MapProviders;
using GMap.NET.WindowsForms;
using GMap.NET.WindowsForms.Markers;
using MIT_SCAN_TX_Lib;
using MIT_FUNCTIONS;

namespace Projektsoftware
{
	public class MyGoogleMapViewer : System.Windows.Forms.UserControl
	{
		private System.ComponentModel.IContainer components = null;
        private System.Windows.Forms.GroupBox GBLayerFilter;
        private System.Windows.Forms.Panel MyPanel;
        private GMap.NET.WindowsForms.GMapControl MyGMap;
        private System.Windows.Forms.Label LabelNothing;
        private System.Windows.Forms.Label LabelTrag;
        private System.Windows.Forms.Label LabelBinder;
        private System.Windows.Forms.Label LabelDeck;
        private System.Windows.Forms.PictureBox PicN;
        private System.Windows.Forms.PictureBox PicT;
        private System.Windows.Forms.PictureBox PicB;
        private System.Windows.Forms.PictureBox PicD;
        private System.Windows.Forms.Label LabelDeckBinderTrag;
        private System.Windows.Forms.PictureBox PicDBT;
        private System.Windows.Forms.Label LabelDeckTrag;
        private System.Windows.Forms.PictureBox PicDT;
        private System.Windows.Forms.Label LabelBinderTrag;
        private System.Windows.Forms.PictureBox PicBT;
        private System.Windows.Forms.Label LabelDeckBinder;
        private System.Windows.Forms.PictureBox PicDB;
        private System.Windows.Forms.GroupBox groupProxy;
        private System.Windows.Forms.TextBox textProxyPort;
        private System.Windows.Forms.TextBox textProxyServer;
        private System.Windows.Forms.Label labelProxyPort;
        private System.Windows.Forms.Label labelProxyServer;
        private System.Windows.Forms.TextBox textProxyUser;
        private System.Windows.Forms.Label labelProxyPassword;
        private System.Windows.Forms.Label labelProxyUser;
        private System.Windows.Forms.TextBox textProxyPassword;
        private System.Resources.ResourceManager MyResources;
        /// <summary>
        /// OverlayAll receives every drawn marker and is used only to zoom the view around them,
        /// then hidden. Each of the other eight holds one marker colour, so the same marker object
        /// sits in OverlayAll and in exactly one category overlay.
        /// </summary>
        private GMapOverlay OverlayAll;
        private GMapOverlay OverlayDeck;
        private GMapOverlay OverlayDeckBinder;
        private GMapOverlay OverlayBinder;
        private GMapOverlay OverlayBinderTrag;
        private GMapOverlay OverlayTrag;
        private GMapOverlay OverlayDeckTrag;
        private GMapOverlay OverlayDeckBinderTrag;
        private GMapOverlay OverlayNothing;

        /// <summary>
        /// Records waiting to be drawn. updateMap reads them in order and uses the first entry as
        /// the initial centre, and AddMarker only adds entries whose latitude and longitude are
        /// both nonzero.
        /// </summary>
        private List<T3DataSet> Markers;
        /// <summary>
        /// Overlay ids. OverlayIDAllMarkers is also passed to ZoomAndCenterMarkers, which finds the
        /// overlay by this id, so it must match the id given to OverlayAll.
        /// </summary>
        private string OverlayIDAllMarkers = "All";
        private string OverlayIDDeckMarkers = "Deck";
        private string OverlayIDDeckBinderMarkers = "DeckBinder";
        private string OverlayIDBinderMarkers = "Binder";
        private string OverlayIDBinderTragMarkers = "BinderTrag";
        private string OverlayIDTragMarkers = "Trag";
        private string OverlayIDDeckTragMarkers = "DeckTrag";
        private string OverlayIDDeckBinderTragMarkers = "DeckBinderTrag";
        private string OverlayIDNothingMarkers = "Nothing";

		public MyGoogleMapViewer()
		{
			InitializeComponent();
            // Init must follow InitializeComponent, because it adds overlays to MyGMap and fills
            // proxy text boxes that the designer code creates.
            Init();
        }
        /// <summary>
        /// Releases the designer components, then lets the base class dispose the child controls.
        /// </summary>
        protected override void Dispose(bool disposing)
        {
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        #region Komponenten-Designer

		/// <summary>
		/// Designer-built layout. It creates the legend, map and proxy controls, applies sizes and
		/// texts from the resource file, and wires the click, leave and resize handlers. The map
		/// starts at zoom 0, which is below its MinZoom of 3; updateMap lifts it into range.
		/// </summary>
		private void InitializeComponent()
		{
			System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(MyGoogleMapViewer));
			this.GBLayerFilter = new System.Windows.Forms.GroupBox();
			this.LabelDeckBinderTrag = new System.Windows.Forms.Label();
			this.PicDBT = new System.Windows.Forms.PictureBox();
			this.LabelDeckTrag = new System.Windows.Forms.Label();
			this.PicDT = new System.Windows.Forms.PictureBox();
			this.LabelBinderTrag = new System.Windows.Forms.Label();
			this.PicBT = new System.Windows.Forms.PictureBox();
			this.LabelDeckBinder = new System.Windows.Forms.Label();
			this.PicDB = new System.Windows.Forms.PictureBox();
			this.LabelNothing = new System.Windows.Forms.Label();
			this.LabelTrag = new System.Windows.Forms.Label();
			this.LabelBinder = new System.Windows.Forms.Label();
			this.LabelDeck = new System.Windows.Forms.Label();
			this.PicN = new System.Windows.Forms.PictureBox();
			this.PicT = new System.Windows.Forms.PictureBox();
			this.PicB = new System.Windows.Forms.PictureBox();
			this.PicD = new System.Windows.Forms.PictureBox();
			this.MyPanel = new System.Windows.Forms.Panel();
			this.MyGMap = new GMap.NET.WindowsForms.GMapControl();
			this.groupProxy = new System.Windows.Forms.GroupBox();
			this.textProxyPort = new System.Windows.Forms.TextBox();
			this.textProxyServer = new System.Windows.Forms.TextBox();
			this.labelProxyPort = new System.Windows.Forms.Label();
			this.labelProxyServer = new System.Windows.Forms.Label();
			this.labelProxyUser = new System.Windows.Forms.Label();
			this.textProxyUser = new System.Windows.Forms.TextBox();
			this.labelProxyPassword = new System.Windows.Forms.Label();
			this.textProxyPassword = new System.Windows.Forms.TextBox();
			this.GBLayerFilter.SuspendLayout();
			((System.ComponentModel.ISupportInitialize)(this.PicDBT)).BeginInit();
			((System.ComponentModel.ISupportInitialize)(this.PicDT)).BeginInit();
			((System.ComponentModel.ISupportInitialize)(this.PicBT)).BeginInit();
			((System.ComponentModel.ISupportInitialize)(this.PicDB)).BeginInit();
			((System.ComponentModel.ISupportInitialize)(this.PicN)).BeginInit();
			((System.ComponentModel.ISupportInitialize)(this.PicT)).BeginInit();
			((System.ComponentModel.ISupportInitialize)(this.PicB)).BeginInit();
			((System.ComponentModel.ISupportInitialize)(this.PicD)).BeginInit();
			this.MyPanel.SuspendLayout();
			this.groupProxy.SuspendLayout();
			this.SuspendLayout();
			// 
			// GBLayerFilter
			// 
			this.GBLayerFilter.Controls.Add(this.LabelDeckBinderTrag);
			this.GBLayerFilter.Controls.Add(this.PicDBT);
			this.GBLayerFilter.Controls.Add(this.LabelDeckTrag);
			this.GBLayerFilter.Controls.Add(this.PicDT);
			this.GBLayerFilter.Controls.Add(this.LabelBinderTrag);
			this.GBLayerFilter.Controls.Add(this.PicBT);
			this.GBLayerFilter.Controls.Add(this.LabelDeckBinder);
			this.GBLayerFilter.Controls.Add(this.PicDB);
			this.GBLayerFilter.Controls.Add(this.LabelNothing);
			this.GBLayerFilter.Controls.Add(this.LabelTrag);
			this.GBLayerFilter.Controls.Add(this.LabelBinder);
			this.GBLayerFilter.Controls.Add(this.LabelDeck);
			this.GBLayerFilter.Controls.Add(this.PicN);
			this.GBLayerFilter.Controls.Add(this.PicT);
			this.GBLayerFilter.Controls.Add(this.PicB);
			this.GBLayerFilter.Controls.Add(this.PicD);
			resources.ApplyResources(this.GBLayerFilter, "GBLayerFilter");
			this.GBLayerFilter.Name = "GBLayerFilter";
			this.GBLayerFilter.TabStop = false;
			// 
			// LabelDeckBinderTrag
			// 
			resources.ApplyResources(this.LabelDeckBinderTrag, "LabelDeckBinderTrag");
			this.LabelDeckBinderTrag.Name = "LabelDeckBinderTrag";
			this.LabelDeckBinderTrag.Click += new System.EventHandler(this.LabelDeckBinderTrag_Click);
			// 
			// PicDBT
			// 
			this.PicDBT.Image = global::Projektsoftware.Properties.Resources.Marker_DeckBinderTrag;
			resources.ApplyResources(this.PicDBT, "PicDBT");
			this.PicDBT.Name = "PicDBT";
			this.PicDBT.TabStop = false;
			this.PicDBT.Click += new System.EventHandler(this.PicDBT_Click);
			// 
			// LabelDeckTrag
			// 
			resources.ApplyResources(this.LabelDeckTrag, "LabelDeckTrag");
			this.LabelDeckTrag.Name = "LabelDeckTrag";
			this.LabelDeckTrag.Click += new System.EventHandler(this.LabelDeckTrag_Click);
			// 
			// PicDT
			// 
			this.PicDT.Image = global::Projektsoftware.Properties.Resources.Marker_DeckTrag;
			resources.ApplyResources(this.PicDT, "PicDT");
			this.PicDT.Name = "PicDT";
			this.PicDT.TabStop = false;
			this.PicDT.Click += new System.EventHandler(this.PicDT_Click);
			// 
			// LabelBinderTrag
			// 
			resources.ApplyResources(this.LabelBinderTrag, "LabelBinderTrag");
			this.LabelBinderTrag.Name = "LabelBinderTrag";
			this.LabelBinderTrag.Click += new System.EventHandler(this.LabelBinderTrag_Click);
			// 
			// PicBT
			// 
			this.PicBT.Image = global::Projektsoftware.Properties.Resources.Marker_BinderTrag;
			resources.ApplyResources(this.PicBT, "PicBT");
			this.PicBT.Name = "PicBT";
			this.PicBT.TabStop = false;
			this.PicBT.Click += new System.EventHandler(this.PicBT_Click);
			// 
			// LabelDeckBinder
			// 
			resources.ApplyResources(this.LabelDeckBinder, "LabelDeckBinder");
			this.LabelDeckBinder.ForeColor = System.Drawing.SystemColors.ControlText;
			this.LabelDeckBinder.Name = "LabelDeckBinder";
			this.LabelDeckBinder.Click += new System.EventHandler(this.LabelDeckBinder_Click);
			// 
			// PicDB
			// 
			this.PicDB.Image = global::Projektsoftware.Properties.Resources.Marker_DeckBinder;
			resources.ApplyResources(this.PicDB, "PicDB");
			this.PicDB.Name = "PicDB";
			this.PicDB.TabStop = false;
			this.PicDB.Click += new System.EventHandler(this.PicDB_Click);
			// 
			// LabelNothing
			// 
			resources.ApplyResources(this.LabelNothing, "LabelNothing");
			this.LabelNothing.Name = "LabelNothing";
			this.LabelNothing.Click += new System.EventHandler(this.LabelNothing_Click);
			// 
			// LabelTrag
			// 
			resources.ApplyResources(this.LabelTrag, "LabelTrag");
			this.LabelTrag.Name = "LabelTrag";
			this.LabelTrag.Click += new System.EventHandler(this.LabelTrag_Click);
			// 
			// LabelBinder
			// 
			resources.ApplyResources(this.LabelBinder, "LabelBinder");
			this.LabelBinder.Name = "LabelBinder";
			this.LabelBinder.Click += new System.EventHandler(this.LabelBinder_Click);
			// 
			// LabelDeck
			// 
			resources.ApplyResources(this.LabelDeck, "LabelDeck");
			this.LabelDeck.ForeColor = System.Drawing.SystemColors.ControlText;
			this.LabelDeck.Name = "LabelDeck";
			this.LabelDeck.Click += new System.EventHandler(this.LabelDeck_Click);
			// 
			// PicN
			// 
			this.PicN.Image = global::Projektsoftware.Properties.Resources.Marker_Nothing;
			resources.ApplyResources(this.PicN, "PicN");
			this.PicN.Name = "PicN";
			this.PicN.TabStop = false;
			this.PicN.Click += new System.EventHandler(this.PicN_Click);
			// 
			// PicT
			// 
			this.PicT.Image = global::Projektsoftware.Properties.Resources.Marker_Trag;
			resources.ApplyResources(this.PicT, "PicT");
			this.PicT.Name = "PicT";
			this.PicT.TabStop = false;
			this.PicT.Click += new System.EventHandler(this.PicT_Click);
			// 
			// PicB
			// 
			this.PicB.Image = global::Projektsoftware.Properties.Resources.Marker_Binder;
			resources.ApplyResources(this.PicB, "PicB");
			this.PicB.Name = "PicB";
			this.PicB.TabStop = false;
			this.PicB.Click += new System.EventHandler(this.PicB_Click);
			// 
			// PicD
			// 
			this.PicD.Image = global::Projektsoftware.Properties.Resources.Marker_Deck;
			resources.ApplyResources(this.PicD, "PicD");
			this.PicD.Name = "PicD";
			this.PicD.TabStop = false;
			this.PicD.Click += new System.EventHandler(this.PicD_Click);
			// 
			// MyPanel
			// 
			this.MyPanel.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
			this.MyPanel.Controls.Add(this.MyGMap);
			resources.ApplyResources(this.MyPanel, "MyPanel");
			this.MyPanel.Name = "MyPanel";
			// 
			// MyGMap
			// 
			this.MyGMap.Bearing = 0F;
			this.MyGMap.CanDragMap = true;
			resources.ApplyResources(this.MyGMap, "MyGMap");
			this.MyGMap.EmptyTileColor = System.Drawing.Color.Navy;
			this.MyGMap.GrayScaleMode = false;
			this.MyGMap.HelperLineOption = GMap.NET.WindowsForms.HelperLineOptions.DontShowHelperLines;
			this.MyGMap.LevelsKeepInMemmory = 5;
			this.MyGMap.MarkersEnabled = true;
			this.MyGMap.MaxZoom = 22;
			this.MyGMap.MinZoom = 3;
			this.MyGMap.MouseWheelZoomType = GMap.NET.MouseWheelZoomType.MousePositionWithoutCenter;
			this.MyGMap.Name = "MyGMap";
			this.MyGMap.NegativeMode = false;
			this.MyGMap.PolygonsEnabled = false;
			this.MyGMap.RetryLoadTile = 0;
			this.MyGMap.RoutesEnabled = false;
			this.MyGMap.ScaleMode = GMap.NET.WindowsForms.ScaleModes.Integer;
			this.MyGMap.SelectedAreaFillColor = System.Drawing.Color.FromArgb(((int)(((byte)(33)))), ((int)(((byte)(65)))), ((int)(((byte)(105)))), ((int)(((byte)(225)))));
			this.MyGMap.ShowTileGridLines = false;
			this.MyGMap.Zoom = 0D;
			// 
			// groupProxy
			// 
			this.groupProxy.Controls.Add(this.textProxyPort);
			this.groupProxy.Controls.Add(this.textProxyPassword);
			this.groupProxy.Controls.Add(this.textProxyUser);
			this.groupProxy.Controls.Add(this.textProxyServer);
			this.groupProxy.Controls.Add(this.labelProxyPort);
			this.groupProxy.Controls.Add(this.labelProxyPassword);
			this.groupProxy.Controls.Add(this.labelProxyUser);
			this.groupProxy.Controls.Add(this.labelProxyServer);
			resources.ApplyResources(this.groupProxy, "groupProxy");
			this.groupProxy.Name = "groupProxy";
			this.groupProxy.TabStop = false;
			// 
			// textProxyPort
			// 
			resources.ApplyResources(this.textProxyPort, "textProxyPort");
			this.textProxyPort.Name = "textProxyPort";
			this.textProxyPort.Leave += new System.EventHandler(this.textProxyPort_Leave);
			// 
			// textProxyServer
			// 
			resources.ApplyResources(this.textProxyServer, "textProxyServer");
			this.textProxyServer.Name = "textProxyServer";
			this.textProxyServer.Leave += new System.EventHandler(this.textProxyServer_Leave);
			// 
			// labelProxyPort
			// 
			resources.ApplyResources(this.labelProxyPort, "labelProxyPort");
			this.labelProxyPort.Name = "labelProxyPort";
			// 
			// labelProxyServer
			// 
			resources.ApplyResources(this.labelProxyServer, "labelProxyServer");
			this.labelProxyServer.Name = "labelProxyServer";
			// 
			// labelProxyUser
			// 
			resources.ApplyResources(this.labelProxyUser, "labelProxyUser");
			this.labelProxyUser.Name = "labelProxyUser";
			// 
			// textProxyUser
			// 
			resources.ApplyResources(this.textProxyUser, "textProxyUser");
			this.textProxyUser.Name = "textProxyUser";
			this.textProxyUser.Leave += new System.EventHandler(this.textProxyUser_Leave);
			// 
			// labelProxyPassword
			// 
			resources.ApplyResources(this.labelProxyPassword, "labelProxyPassword");
			this.labelProxyPassword.Name = "labelProxyPassword";
			// 
			// textProxyPassword
			// 
			resources.ApplyResources(this.textProxyPassword, "textProxyPassword");
			this.textProxyPassword.Name = "textProxyPassword";
			this.textProxyPassword.UseSystemPasswordChar = true;
			// 
			// MyGoogleMapViewer
			// 
			resources.ApplyResources(this, "$this");
			this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
			this.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D;
			this.Controls.Add(this.groupProxy);
			this.Controls.Add(this.MyPanel);
			this.Controls.Add(this.GBLayerFilter);
			this.MinimumSize = new System.Drawing.Size(116, 107);
			this.Name = "MyGoogleMapViewer";
			this.Resize += new System.EventHandler(this.MyGoogleMapViewer_Resize);
			this.GBLayerFilter.ResumeLayout(false);
			this.GBLayerFilter.PerformLayout();
			((System.ComponentModel.ISupportInitialize)(this.PicDBT)).EndInit();
			((System.ComponentModel.ISupportInitialize)(this.PicDT)).EndInit();
			((System.ComponentModel.ISupportInitialize)(this.PicBT)).EndInit();
			((System.ComponentModel.ISupportInitialize)(this.PicDB)).EndInit();
			((System.ComponentModel.ISupportInitialize)(this.PicN)).EndInit();
			((System.ComponentModel.ISupportInitialize)(this.PicT)).EndInit();
			((System.ComponentModel.ISupportInitialize)(this.PicB)).EndInit();
			((System.ComponentModel.ISupportInitialize)(this.PicD)).EndInit();
			this.MyPanel.ResumeLayout(false);
			this.groupProxy.ResumeLayout(false);
			this.groupProxy.PerformLayout();
			this.ResumeLayout(false);
		}
		#endregion

		#region normale Routinen
		/// <summary>
		/// Creates the empty record list and the nine overlays with their ids, registers the
		/// overlays with the map, and restores the saved proxy settings into the text boxes.
		/// </summary>
		private void Init()
        {
            Markers = new List<T3DataSet>();
            OverlayAll = new GMapOverlay(OverlayIDAllMarkers);
            OverlayDeck = new GMapOverlay(OverlayIDDeckMarkers);
            OverlayDeckBinder = new GMapOverlay(OverlayIDDeckBinderMarkers);
            OverlayBinder = new GMapOverlay(OverlayIDBinderMarkers);
            OverlayBinderTrag = new GMapOverlay(OverlayIDBinderTragMarkers);
            OverlayTrag = new GMapOverlay(OverlayIDTragMarkers);
            OverlayDeckTrag = new GMapOverlay(OverlayIDDeckTragMarkers);
            OverlayDeckBinderTrag = new GMapOverlay(OverlayIDDeckBinderTragMarkers);
            OverlayNothing = new GMapOverlay(OverlayIDNothingMarkers);

            // The overlays must be in MyGMap.Overlays before updateMap fills them, or their
            // markers are not rendered.
            MyGMap.Overlays.Add(OverlayAll);
            MyGMap.Overlays.Add(OverlayNothing);
            MyGMap.Overlays.Add(OverlayDeckBinderTrag);
            MyGMap.Overlays.Add(OverlayDeckTrag);
            MyGMap.Overlays.Add(OverlayTrag);
            MyGMap.Overlays.Add(OverlayBinderTrag);
            MyGMap.Overlays.Add(OverlayBinder);
            MyGMap.Overlays.Add(OverlayDeckBinder);
            MyGMap.Overlays.Add(OverlayDeck);

            // Only the server, port and user are restored. The password box starts empty, so
            // updateMap attaches no credentials until the user types one.
            GeneralSettings MySettings = new GeneralSettings();
            textProxyServer.Text = MySettings.getProxyServer();
            // String concatenation turns the stored port number into text. A stored 0 shows as
            // "0", which updateMap treats as "no proxy".
            textProxyPort.Text = "" + MySettings.getProxyPort();
            textProxyUser.Text = MySettings.getProxyUser();
        }

        /// <summary>
        /// Rebuilds all overlays from Markers and sets the provider, proxy and zoom. With
        /// CenterToMarkers true, it first centres on the first record and, after filling the
        /// overlays, zooms to fit all drawn markers. With false, the current position is kept. With
        /// no records, it moves to a fixed default position at zoom 17 and leaves every overlay
        /// empty.
        /// </summary>
        public void updateMap(bool CenterToMarkers)
        {
            System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor;
            if(Markers.Count > 0) 
            {
                GeneralSettings Settings = new GeneralSettings();
                int Language = Settings.GetLanguage();
                if(CenterToMarkers) MyGMap.Position = new PointLatLng(Markers[0].getGPS()[0], Markers[0].getGPS()[1]);
	            MyGMap.MapProvider = GoogleMapProvider.Instance;
                // A proxy is built only when the server box is not blank and the port text is not
                // "0". For example, a filled server with port "8080" creates a WebProxy, while
                // port "0" or a blank server selects EmptyWebProxy.Instance.
                if (!textProxyServer.Text.Trim().Equals("") && textProxyPort.Text.Trim() != "0")
                {
                    System.Net.WebProxy WebProxy = new System.Net.WebProxy(textProxyServer.Text.Trim(), General.convertToInt32(textProxyPort.Text.Trim()));
                    // Credentials are attached only when both user and password are non-blank
                    // after trimming.
                    if (!textProxyUser.Text.Trim().Equals("") && !textProxyPassword.Text.Trim().Equals(""))
                    {
                        WebProxy.Credentials = new System.Net.NetworkCredential(textProxyUser.Text.Trim(), textProxyPassword.Text.Trim());
                    }
                    // GMapProvider.WebProxy is static, so the proxy applies to all map providers
                    // in the process, not only this control. It is cleared when no server is given
                    // or the port text is "0".
                    GMapProvider.WebProxy = WebProxy;
                }
                else GMapProvider.WebProxy = EmptyWebProxy.Instance;
	            // The designer leaves Zoom at 0, so the first call raises it to 3. Later calls
	            // keep the user's zoom as long as it lies between 3 and 22.
	            MyGMap.MinZoom = 3;
	            MyGMap.MaxZoom = 22;
                if (MyGMap.Zoom < MyGMap.MinZoom) MyGMap.Zoom = MyGMap.MinZoom;
                if (MyGMap.Zoom > MyGMap.MaxZoom) MyGMap.Zoom = MyGMap.MaxZoom;

                // The overlays are cleared before refilling, so repeated calls replace markers
                // instead of stacking duplicates. Visibility set by the legend toggles survives,
                // because only the marker lists are emptied.
                OverlayAll.Markers.Clear();
                OverlayDeck.Markers.Clear();
                OverlayDeckBinder.Markers.Clear();
                OverlayBinder.Markers.Clear();
                OverlayBinderTrag.Markers.Clear();
                OverlayTrag.Markers.Clear();
                OverlayDeckTrag.Markers.Clear();
                OverlayDeckBinderTrag.Markers.Clear();
                OverlayNothing.Markers.Clear();
                for(int i = 0; i<Markers.Count; i++)
                {
                    T3DataSet MyT3Measurement = Markers[i];
		            // arrow acts as the "not drawn" value. It remains when the layer byte is
		            // outside 0 to 7, or when the label tested for that byte is disabled.
		            GMarkerGoogleType Marker = GMarkerGoogleType.arrow;
		            // Maps the layer byte to a colour: 0 blue, 1 red, 2 purple, 3 orange, 4 green,
		            // 5 yellow, 6 pink, 7 light blue. Each byte is gated by the Enabled flag of
		            // the label on its line; for example, a record with byte 6 is drawn only while
		            // LabelTrag is enabled.
		            if(MyT3Measurement.getLayerByte() == 0 && LabelNothing.Enabled )     Marker = GMarkerGoogleType.blue_dot;
		            if(MyT3Measurement.getLayerByte() == 1 && LabelDeck.Enabled )        Marker = GMarkerGoogleType.red_dot;
		            if(MyT3Measurement.getLayerByte() == 2 && LabelDeck.Enabled )        Marker = GMarkerGoogleType.purple_dot;
		            if(MyT3Measurement.getLayerByte() == 3 && LabelBinder.Enabled )      Marker = GMarkerGoogleType.orange_dot;
		            if(MyT3Measurement.getLayerByte() == 4 && LabelBinder.Enabled )      Marker = GMarkerGoogleType.green_dot;
		            if(MyT3Measurement.getLayerByte() == 5 && LabelTrag.Enabled )        Marker = GMarkerGoogleType.yellow_dot;
		            if(MyT3Measurement.getLayerByte() == 6 && LabelTrag.Enabled )        Marker = GMarkerGoogleType.pink_dot;
		            if(MyT3Measurement.getLayerByte() == 7 && LabelTrag.Enabled )        Marker = GMarkerGoogleType.lightblue_dot;

		            if(Marker != GMarkerGoogleType.arrow) //Sonst wird Wert nicht markiert.
		            {
			            // getGPS index 0 is used as latitude and index 1 as longitude, matching
			            // the PointLatLng argument order.
			            GMarkerGoogle HistoryMarkerEdited = new GMarkerGoogle(new PointLatLng((double)MyT3Measurement.getGPS()[0],(double)MyT3Measurement.getGPS()[1]), Marker);
			            HistoryMarkerEdited.ToolTip = new GMapToolTip(HistoryMarkerEdited);
                        // The record builds its own tooltip text, using the language number read
                        // from GeneralSettings once per call.
                        HistoryMarkerEdited.ToolTipText = MyT3Measurement.getToolTip(Language);
			            OverlayAll.Markers.Add(HistoryMarkerEdited);

			            // The colour chosen above decides the category overlay; for example, byte
			            // 3 gives orange_dot and lands in OverlayBinder. These pairs must stay in
			            // step with the byte-to-colour lines.
			            if(Marker == GMarkerGoogleType.blue_dot) OverlayNothing.Markers.Add(HistoryMarkerEdited);
			            if(Marker == GMarkerGoogleType.red_dot) OverlayDeck.Markers.Add(HistoryMarkerEdited);
			            if(Marker == GMarkerGoogleType.purple_dot) OverlayDeckBinder.Markers.Add(HistoryMarkerEdited);
			            if(Marker == GMarkerGoogleType.orange_dot) OverlayBinder.Markers.Add(HistoryMarkerEdited);
			            if(Marker == GMarkerGoogleType.green_dot) OverlayBinderTrag.Markers.Add(HistoryMarkerEdited);
			            if(Marker == GMarkerGoogleType.yellow_dot) OverlayTrag.Markers.Add(HistoryMarkerEdited);
			            if(Marker == GMarkerGoogleType.pink_dot) OverlayDeckTrag.Markers.Add(HistoryMarkerEdited);
			            if(Marker == GMarkerGoogleType.lightblue_dot) OverlayDeckBinderTrag.Markers.Add(HistoryMarkerEdited);
		            }
	            }
                // Fits the view around every marker added to OverlayAll in this pass, finding the
                // overlay by its id.
                if(CenterToMarkers) MyGMap.ZoomAndCenterMarkers(OverlayIDAllMarkers);
                // Hidden because each marker is also in a category overlay. Left visible, it would
                // draw every marker twice and make the legend toggles ineffective.
                OverlayAll.IsVisibile = false;
            }
            else
            {
                // Fallback view used when no records are loaded.
                PointLatLng MyPosition = new PointLatLng(51.01348, 13.75428);
                MyGMap.Position = MyPosition;
                MyGMap.MapProvider = GoogleMapProvider.Instance;
                // Applies the same proxy rule as the branch above, so a change to one branch has
                // to be repeated here.
                if (!textProxyServer.Text.Trim().Equals("") && textProxyPort.Text.Trim() != "0")
                {
                    System.Net.WebProxy WebProxy = new System.Net.WebProxy(textProxyServer.Text.Trim(), General.convertToInt32(textProxyPort.Text.Trim()));
                    if (!textProxyUser.Text.Trim().Equals("") && !textProxyPassword.Text.Trim().Equals(""))
                    {
                        WebProxy.Credentials = new System.Net.NetworkCredential(textProxyUser.Text.Trim(), textProxyPassword.Text.Trim());
                    }
                    GMapProvider.WebProxy = WebProxy;
                }
                else GMapProvider.WebProxy = EmptyWebProxy.Instance;
                MyGMap.MinZoom = 3;
                MyGMap.MaxZoom = 22;
                if (MyGMap.Zoom < MyGMap.MinZoom) MyGMap.Zoom = MyGMap.MinZoom;
                if (MyGMap.Zoom > MyGMap.MaxZoom) MyGMap.Zoom = MyGMap.MaxZoom;

                OverlayAll.Markers.Clear();
                OverlayDeck.Markers.Clear();
                OverlayDeckBinder.Markers.Clear();
                OverlayBinder.Markers.Clear();
                OverlayBinderTrag.Markers.Clear();
                OverlayTrag.Markers.Clear();
                OverlayDeckTrag.Markers.Clear();
                OverlayDeckBinderTrag.Markers.Clear();
                OverlayNothing.Markers.Clear();
                // Sets a fixed zoom for the empty map, replacing the value just clamped.
                MyGMap.Zoom = 17;

            }
            // Both branches end here: the centre cross is hidden and the map is repainted before
            // the cursor returns to normal.
            MyGMap.ShowCenter = false;
            MyGMap.Refresh();
            MyGMap.Update();
            System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default;
        }

        /// <summary>
        /// Adds each record through the single-record overload, so the zero-coordinate filter
        /// applies to all of them. Nothing is redrawn; updateMap must be called afterwards.
        /// </summary>
        public void AddMarker(List<T3DataSet> InMarker)
        {
            foreach (T3DataSet Marker in InMarker)
            {
                AddMarker(Marker);
            }
        }

        public void AddMarker(T3DataSet ToAdd)
        {
            // A record is kept only when both coordinates differ from 0, so (0, 12.5) and (48.1,
            // 0) are dropped as well as (0, 0). Duplicates are not checked, so adding the same
            // record twice draws two markers.
            if(ToAdd.getGPS()[0] != 0f && ToAdd.getGPS()[1] != 0f) Markers.Add(ToAdd);
        }

        /// <summary>
        /// Empties only the list. The overlays keep showing the old markers until updateMap runs
        /// again.
        /// </summary>
        public void ClearMarker() { Markers.Clear(); }

        /// <summary>
        /// Redraws without recentring. The position stays where it is, and the zoom is only clamped
        /// to the 3 to 22 range.
        /// </summary>
        public void setRoadmap() { updateMap(false); }

	    /// <summary>
	    /// Lays out the legend as one row of picture-label pairs starting at x 20, with each
	    /// picture placed 20 pixels after the previous label's right edge. The legend box is then
	    /// sized to end 20 pixels past LabelNothing, and the proxy box is placed 10 pixels to its
	    /// right with the same height.
	    /// </summary>
	    private void MyGoogleMapViewer_Resize(object sender, System.EventArgs e)
	    {
		    int DistanceBeteenCheckboxPictureAndText = 5;
		    int DistanceBeteenCheckboxes = 20;
		    int HeightPictureBox = 25;
		    int HeightLabel = 30;

		    //Grössenänderung Panel
            MyPanel.Height = this.Height - (GBLayerFilter.Height + 10);

		    PicD.Location = new System.Drawing.Point(20, HeightPictureBox);
		    // Pictures sit at y 25 and labels at y 30, and each label starts right at its
		    // picture's right edge. For example, if PicD is 20 wide, LabelDeck starts at x 40.
		    LabelDeck.Location = new System.Drawing.Point(PicD.Location.X + PicD.Width, HeightLabel);
		    PicDB.Location = new System.Drawing.Point(LabelDeck.Location.X+ LabelDeck.Width + DistanceBeteenCheckboxes, HeightPictureBox);
		    LabelDeckBinder.Location = new System.Drawing.Point(PicDB.Location.X + PicDB.Width, HeightLabel);
		    PicB.Location = new System.Drawing.Point(LabelDeckBinder.Location.X+ LabelDeckBinder.Width + DistanceBeteenCheckboxes, HeightPictureBox);
		    LabelBinder.Location = new System.Drawing.Point(PicB.Location.X + PicB.Width, HeightLabel);
		    PicBT.Location = new System.Drawing.Point(LabelBinder.Location.X+ LabelBinder.Width + DistanceBeteenCheckboxes, HeightPictureBox);
		    LabelBinderTrag.Location = new System.Drawing.Point(PicBT.Location.X + PicBT.Width, HeightLabel);
		    PicT.Location = new System.Drawing.Point(LabelBinderTrag.Location.X+ LabelBinderTrag.Width + DistanceBeteenCheckboxes, HeightPictureBox);
		    LabelTrag.Location = new System.Drawing.Point(PicT.Location.X + PicT.Width, HeightLabel);
		    PicDT.Location = new System.Drawing.Point(LabelTrag.Location.X+ LabelTrag.Width + DistanceBeteenCheckboxes, HeightPictureBox);
		    LabelDeckTrag.Location = new System.Drawing.Point(PicDT.Location.X + PicDT.Width, HeightLabel);
		    PicDBT.Location = new System.Drawing.Point(LabelDeckTrag.Location.X+ LabelDeckTrag.Width + DistanceBeteenCheckboxes, HeightPictureBox);
		    LabelDeckBinderTrag.Location = new System.Drawing.Point(PicDBT.Location.X + PicDBT.Width, HeightLabel);
		    PicN.Location = new System.Drawing.Point(LabelDeckBinderTrag.Location.X+ LabelDeckBinderTrag.Width + DistanceBeteenCheckboxes, HeightPictureBox);
		    LabelNothing.Location = new System.Drawing.Point(PicN.Location.X + PicN.Width, HeightLabel);

            // Because the width is taken from the last label's right edge, longer label texts
            // widen the legend box and push the proxy box further right.
            GBLayerFilter.Width = LabelNothing.Location.X + LabelNothing.Width + 20;
            groupProxy.Height = GBLayerFilter.Height;

            groupProxy.Location = new System.Drawing.Point(GBLayerFilter.Location.X + GBLayerFilter.Width + 10, GBLayerFilter.Location.Y);
            // The proxy labels sit 3 pixels lower than their text boxes. Each box follows its
            // label by 5 pixels, and the next label follows the box by 30 pixels.
            labelProxyServer.Location = new System.Drawing.Point(20, HeightPictureBox + 3);
            textProxyServer.Location = new System.Drawing.Point(labelProxyServer.Location.X + labelProxyServer.Width + DistanceBeteenCheckboxPictureAndText, HeightPictureBox);
            labelProxyPort.Location = new System.Drawing.Point(textProxyServer.Location.X + textProxyServer.Width + 30, HeightPictureBox + 3);
            textProxyPort.Location = new System.Drawing.Point(labelProxyPort.Location.X + labelProxyPort.Width + DistanceBeteenCheckboxPictureAndText, HeightPictureBox);
            labelProxyUser.Location = new System.Drawing.Point(textProxyPort.Location.X + textProxyPort.Width + 30, HeightPictureBox + 3);
            textProxyUser.Location = new System.Drawing.Point(labelProxyUser.Location.X + labelProxyUser.Width + DistanceBeteenCheckboxPictureAndText, HeightPictureBox);
            labelProxyPassword.Location = new System.Drawing.Point(textProxyUser.Location.X + textProxyUser.Width + 30, HeightPictureBox + 3);
            textProxyPassword.Location = new System.Drawing.Point(labelProxyPassword.Location.X + labelProxyPassword.Width + DistanceBeteenCheckboxPictureAndText, HeightPictureBox);
            groupProxy.Width = textProxyPassword.Location.X + textProxyPassword.Width + 30;
        }

        /// <summary>
        /// Sets the legend texts from the project resources for the current UI culture, joining the
        /// category word and the layer word with a hyphen. The ResourceManager is created on the
        /// first call and reused afterwards. LabelNothing and the proxy labels are not changed here
        /// and keep their designer text.
        /// </summary>
        public void OrganizeLanguage()
        {
	        if(MyResources == null)MyResources = new System.Resources.ResourceManager("Projektsoftware.Properties.Resources",typeof(global::Projektsoftware.Properties.Resources).Assembly);
	        GBLayerFilter.Text = MyResources.GetString("IDS_TRM_LAYER_SELECTION");
	        LabelDeck.Text = MyResources.GetString("IDS_TRM_D")+"-"+MyResources.GetString("IDS_TRM_LAYER");
	        LabelDeckBinder.Text = MyResources.GetString("IDS_TRM_DB")+"-"+MyResources.GetString("IDS_TRM_LAYER");
	        LabelBinder.Text = MyResources.GetString("IDS_TRM_B")+"-"+MyResources.GetString("IDS_TRM_LAYER");
	        LabelBinderTrag.Text = MyResources.GetString("IDS_TRM_BT")+"-"+MyResources.GetString("IDS_TRM_LAYER");
	        LabelTrag.Text = MyResources.GetString("IDS_TRM_T")+"-"+MyResources.GetString("IDS_TRM_LAYER");
	        LabelDeckTrag.Text = MyResources.GetString("IDS_TRM_DT")+"-"+MyResources.GetString("IDS_TRM_LAYER");
	        LabelDeckBinderTrag.Text = MyResources.GetString("IDS_TRM_DBT")+"-"+MyResources.GetString("IDS_TRM_LAYER");
        }

        #region Ändern des Filters in der Karte
        /// <summary>
        /// Each legend picture and its label call the same Change method, so clicking either one
        /// toggles the same category.
        /// </summary>
        private void PicD_Click(object sender, System.EventArgs e)
        {
            ChangeD();
        }

        private void PicDB_Click(object sender, System.EventArgs e)
        {
            ChangeDB();
        }

        private void PicB_Click(object sender, System.EventArgs e)
        {
            ChangeB();
        }
    
        private void PicBT_Click(object sender, System.EventArgs e)
        {
            ChangeBT();
        }
        
        private void PicT_Click(object sender, System.EventArgs e)
        {
            ChangeT();
        }

        private void PicDT_Click(object sender, System.EventArgs e)
        {
            ChangeDT();

        }

        private void PicDBT_Click(object sender, System.EventArgs e)
        {
            ChangeDBT();
        }

        private void PicN_Click(object sender, System.EventArgs e)
        {
            ChangeN();
        }

        private void LabelDeck_Click(object sender, System.EventArgs e)
        {
            ChangeD();
        }

        private void LabelDeckBinder_Click(object sender, System.EventArgs e)
        {
            ChangeDB();
        }

        private void LabelBinder_Click(object sender, System.EventArgs e)
        {
            ChangeB();
        }

        private void LabelBinderTrag_Click(object sender, System.EventArgs e)
        {
            ChangeBT();
        }

        private void LabelTrag_Click(object sender, System.EventArgs e)
        {
            ChangeT();
        }

        private void LabelDeckTrag_Click(object sender, System.EventArgs e)
        {
            ChangeDT();
        }

        private void LabelDeckBinderTrag_Click(object sender, System.EventArgs e)
        {
            ChangeDBT();
        }

        private void LabelNothing_Click(object sender, System.EventArgs e)
        {
            ChangeN();
        }
        /// <summary>
        /// Flips OverlayDeck visibility. A visible overlay gets its category image and normal text
        /// colour; a hidden one gets the shared disabled image and grey text. The markers stay in
        /// the overlay, so no rebuild is needed. Label.Enabled is not changed, so the filter in
        /// updateMap is unaffected.
        /// </summary>
        private void ChangeD()
        {
            OverlayDeck.IsVisibile = !OverlayDeck.IsVisibile;
            if (OverlayDeck.IsVisibile)
            {
                PicD.Image = global::Projektsoftware.Properties.Resources.Marker_Deck;
                LabelDeck.ForeColor = SystemColors.ControlText;
            }
            else
            {
		        PicD.Image = global::Projektsoftware.Properties.Resources.Marker_Disabled;
                LabelDeck.ForeColor = Color.DarkGray;
            }
	    }
        /// <summary>
        /// Same toggle as ChangeD, applied to OverlayDeckBinder and its picture and label.
        /// </summary>
        private void ChangeDB()
        {
            OverlayDeckBinder.IsVisibile = !OverlayDeckBinder.IsVisibile;
            if (OverlayDeckBinder.IsVisibile)
            {
                PicDB.Image = global::Projektsoftware.Properties.Resources.Marker_DeckBinder;
                LabelDeckBinder.ForeColor = SystemColors.ControlText;
            }
            else
            {
                PicDB.Image = global::Projektsoftware.Properties.Resources.Marker_Disabled;
                LabelDeckBinder.ForeColor = Color.DarkGray;
            }
        }
        /// <summary>
        /// Same toggle as ChangeD, applied to OverlayBinder and its picture and label.
        /// </summary>
        private void ChangeB()
        {
            OverlayBinder.IsVisibile = !OverlayBinder.IsVisibile;
            if (OverlayBinder.IsVisibile)
            {
                PicB.Image = global::Projektsoftware.Properties.Resources.Marker_Binder;
                LabelBinder.ForeColor = SystemColors.ControlText;
            }
            else
            {
                PicB.Image = global::Projektsoftware.Properties.Resources.Marker_Disabled;
                LabelBinder.ForeColor = Color.DarkGray;
            }
        }

        /// <summary>
        /// Same toggle as ChangeD, applied to OverlayBinderTrag and its picture and label.
        /// </summary>
        private void ChangeBT()
        {
            OverlayBinderTrag.IsVisibile = !OverlayBinderTrag.IsVisibile;
            if (OverlayBinderTrag.IsVisibile)
            {
                PicBT.Image = global::Projektsoftware.Properties.Resources.Marker_BinderTrag;
                LabelBinderTrag.ForeColor = SystemColors.ControlText;
            }
            else
            {
                PicBT.Image = global::Projektsoftware.Properties.Resources.Marker_Disabled;
                LabelBinderTrag.ForeColor = Color.DarkGray;
            }
        }

        /// <summary>
        /// Same toggle as ChangeD, applied to OverlayTrag and its picture and label.
        /// </summary>
        private void ChangeT()
        {
            OverlayTrag.IsVisibile = !OverlayTrag.IsVisibile;
            if (OverlayTrag.IsVisibile)
            {
                PicT.Image = global::Projektsoftware.Properties.Resources.Marker_Trag;
                LabelTrag.ForeColor = SystemColors.ControlText;
            }
            else
            {
                PicT.Image = global::Projektsoftware.Properties.Resources.Marker_Disabled;
                LabelTrag.ForeColor = Color.DarkGray;
            }
        }

        /// <summary>
        /// Same toggle as ChangeD, applied to OverlayDeckTrag and its picture and label.
        /// </summary>
        private void ChangeDT()
        {
            OverlayDeckTrag.IsVisibile = !OverlayDeckTrag.IsVisibile;
            if (OverlayDeckTrag.IsVisibile)
            {
                PicDT.Image = global::Projektsoftware.Properties.Resources.Marker_DeckTrag;
                LabelDeckTrag.ForeColor = SystemColors.ControlText;
            }
            else
            {
                PicDT.Image = global::Projektsoftware.Properties.Resources.Marker_Disabled;
                LabelDeckTrag.ForeColor = Color.DarkGray;
            }
        }

        /// <summary>
        /// Same toggle as ChangeD, applied to OverlayDeckBinderTrag and its picture and label.
        /// </summary>
        private void ChangeDBT()
        {
            OverlayDeckBinderTrag.IsVisibile = !OverlayDeckBinderTrag.IsVisibile;
            if (OverlayDeckBinderTrag.IsVisibile)
            {
                PicDBT.Image = global::Projektsoftware.Properties.Resources.Marker_DeckBinderTrag;
                LabelDeckBinderTrag.ForeColor = SystemColors.ControlText;
            }
            else
            {
                PicDBT.Image = global::Projektsoftware.Properties.Resources.Marker_Disabled;
                LabelDeckBinderTrag.ForeColor = Color.DarkGray;
            }
        }

        /// <summary>
        /// Toggles OverlayNothing, which holds the blue markers for records with layer byte 0.
        /// </summary>
        private void ChangeN()
        {
            OverlayNothing.IsVisibile = !OverlayNothing.IsVisibile;
            if (OverlayNothing.IsVisibile)
            {
                PicN.Image = global::Projektsoftware.Properties.Resources.Marker_Nothing;
                LabelNothing.ForeColor = SystemColors.ControlText;
            }
            else
            {
                PicN.Image = global::Projektsoftware.Properties.Resources.Marker_Disabled;
                LabelNothing.ForeColor = Color.DarkGray;
            }
        }
        #endregion

        #region Events Proxy-Einstellungen
        /// <summary>
        /// Saves the trimmed server text as soon as the box loses focus, through a new
        /// GeneralSettings instance that is written immediately.
        /// </summary>
        private void textProxyServer_Leave(object sender, EventArgs e)
        {
            GeneralSettings Settings = new GeneralSettings();
            Settings.setProxyServer(textProxyServer.Text.Trim());
            Settings.WriteSettings();
        }

        /// <summary>
        /// The port text is converted with General.convertToInt32 before it is saved. updateMap
        /// converts the same text again when it builds the proxy.
        /// </summary>
        private void textProxyPort_Leave(object sender, EventArgs e)
        {
            GeneralSettings Settings = new GeneralSettings();
            Settings.setProxyPort(General.convertToInt32(textProxyPort.Text.Trim()));
            Settings.WriteSettings();
        }

        /// <summary>
        /// Saves the trimmed user name on leaving the box, in the same way as the server.
        /// </summary>
        private void textProxyUser_Leave(object sender, EventArgs e)
        {
            GeneralSettings Settings = new GeneralSettings();
            Settings.setProxyUser(textProxyUser.Text.Trim());
            Settings.WriteSettings();
        }
        #endregion

        #endregion
    }
}
