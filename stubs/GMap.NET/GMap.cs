// Stand-in for GMap.NET (map control, overlays, markers): draws the markers on a blank map; no tiles are loaded.
using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.Drawing;
using System.Linq;
using System.Windows.Forms;
using GMap.NET.MapProviders;
using GMap.NET.WindowsForms.Markers;

namespace GMap.NET
{
    public struct PointLatLng
    {
        public double Lat, Lng;

        public PointLatLng(double InLat, double InLng)
        {
            Lat = InLat;
            Lng = InLng;
        }
    }

    public enum MouseWheelZoomType { MousePositionAndCenter, MousePositionWithoutCenter, ViewCenter }
}

namespace GMap.NET.MapProviders
{
    public class GMapProvider
    {
        /// <summary>The proxy the tile requests would take.</summary>
        public static System.Net.IWebProxy WebProxy = EmptyWebProxy.Instance;
    }

    /// <summary>No proxy: the requests go straight to the server.</summary>
    public sealed class EmptyWebProxy : System.Net.IWebProxy
    {
        public static readonly EmptyWebProxy Instance = new EmptyWebProxy();
        public System.Net.ICredentials Credentials { get; set; }
        public Uri GetProxy(Uri InUri) { return InUri; }
        public bool IsBypassed(Uri InUri) { return true; }
    }

    public class GoogleMapProvider : GMapProvider
    {
        public static readonly GoogleMapProvider Instance = new GoogleMapProvider();
    }
}

namespace GMap.NET.WindowsForms
{
    public enum HelperLineOptions { DontShowHelperLines, ShowAlways, ShowOnModifierKey }
    public enum ScaleModes { Integer, Fractional }

    public class GMapMarker
    {
        public PointLatLng Position;
        public GMapToolTip ToolTip;
        public string ToolTipText;

        public GMapMarker(PointLatLng InPosition)
        {
            Position = InPosition;
        }
    }

    public class GMapToolTip
    {
        public GMapMarker Marker;

        public GMapToolTip(GMapMarker InMarker)
        {
            Marker = InMarker;
        }
    }

    public class GMapOverlay
    {
        public string Id;
        public bool IsVisibile = true;
        public ObservableCollection<GMapMarker> Markers = new ObservableCollection<GMapMarker>();
        internal GMapControl Control;

        public GMapOverlay(string InId)
        {
            Id = InId;
            Markers.CollectionChanged += (s, e) => { if (Control != null) Control.Invalidate(); };
        }
    }

    /// <summary>A blank map: the markers of the visible overlays are drawn at their place around Position, scaled by Zoom.</summary>
    public class GMapControl : UserControl
    {
        public float Bearing;
        public bool CanDragMap, GrayScaleMode, MarkersEnabled = true, NegativeMode, PolygonsEnabled, RoutesEnabled, ShowCenter, ShowTileGridLines;
        public Color EmptyTileColor = Color.Navy, SelectedAreaFillColor;
        public HelperLineOptions HelperLineOption;
        public int LevelsKeepInMemmory, RetryLoadTile, MaxZoom = 17, MinZoom = 2;
        public GMapProvider MapProvider;
        public MouseWheelZoomType MouseWheelZoomType;
        public ScaleModes ScaleMode;
        public PointLatLng Position;
        public ObservableCollection<GMapOverlay> Overlays = new ObservableCollection<GMapOverlay>();
        private double zoom;

        public GMapControl()
        {
            DoubleBuffered = true;
            Overlays.CollectionChanged += (s, e) => { foreach (GMapOverlay o in Overlays) o.Control = this; Invalidate(); };
        }

        public double Zoom
        {
            get { return zoom; }
            set { zoom = Math.Max(MinZoom, Math.Min(MaxZoom, value)); Invalidate(); }
        }

        /// <summary>Pixels per degree at the zoom level, as on a web map of 256 pixel tiles.</summary>
        private double Scale { get { return 256 * Math.Pow(2, zoom) / 360; } }

        public Point FromLatLngToLocal(PointLatLng P)
        {
            return new Point((int)(Width / 2 + (P.Lng - Position.Lng) * Scale), (int)(Height / 2 - (P.Lat - Position.Lat) * Scale));
        }

        /// <summary>Centres the map on the overlay's markers and takes the highest zoom that shows them all.</summary>
        public bool ZoomAndCenterMarkers(string OverlayId)
        {
            List<GMapMarker> m = Overlays.Where(o => o.Id == OverlayId).SelectMany(o => o.Markers).ToList();
            if (m.Count == 0) return false;
            double minLat = m.Min(x => x.Position.Lat), maxLat = m.Max(x => x.Position.Lat), minLng = m.Min(x => x.Position.Lng), maxLng = m.Max(x => x.Position.Lng);
            Position = new PointLatLng((minLat + maxLat) / 2, (minLng + maxLng) / 2);
            zoom = MaxZoom;
            while (zoom > MinZoom && ((maxLng - minLng) * Scale > Width - 40 || (maxLat - minLat) * Scale > Height - 40)) zoom--;
            Invalidate();
            return true;
        }

        protected override void OnPaint(PaintEventArgs e)
        {
            base.OnPaint(e);
            e.Graphics.Clear(Color.WhiteSmoke);
            if (!MarkersEnabled) return;
            foreach (GMapOverlay o in Overlays.Where(o => o.IsVisibile))
                foreach (GMapMarker m in o.Markers)
                {
                    Point p = FromLatLngToLocal(m.Position);
                    using (SolidBrush b = new SolidBrush(m is GMarkerGoogle ? ((GMarkerGoogle)m).Color : Color.Red))
                        e.Graphics.FillEllipse(b, p.X - 5, p.Y - 5, 10, 10);
                    e.Graphics.DrawEllipse(Pens.Black, p.X - 5, p.Y - 5, 10, 10);
                }
        }
    }
}

namespace GMap.NET.WindowsForms.Markers
{
    public enum GMarkerGoogleType
    {
        none = 0, arrow, blue, blue_small, blue_dot, blue_pushpin, brown_small, gray_small, green, green_small, green_dot, green_pushpin,
        green_big_go, yellow, yellow_small, yellow_dot, yellow_big_pause, yellow_pushpin, lightblue, lightblue_dot, lightblue_pushpin,
        orange, orange_small, orange_dot, pink, pink_dot, pink_pushpin, purple, purple_small, purple_dot, purple_pushpin, red, red_small,
        red_dot, red_pushpin, red_big_stop, black_small, white_small
    }

    public class GMarkerGoogle : GMapMarker
    {
        public GMarkerGoogleType Type;

        public GMarkerGoogle(PointLatLng P, GMarkerGoogleType InType) : base(P)
        {
            Type = InType;
        }

        /// <summary>The colour the type names.</summary>
        public Color Color
        {
            get
            {
                string n = Type.ToString().Split('_')[0];
                return n == "lightblue" ? Color.LightBlue : Color.FromName(n);
            }
        }
    }
}

namespace GMap.NET.WindowsForms.ToolTips
{
    public class GMapRoundedToolTip : GMapToolTip
    {
        public GMapRoundedToolTip(GMapMarker InMarker) : base(InMarker) { }
    }
}
