// Stand-in for the game's .NET script host (namespace GTA): values, enums and the things a script draws or marks.
using System;
using System.Collections.Generic;
using System.Globalization;
using Color = System.Drawing.Color;
using RectangleF = System.Drawing.RectangleF;
using Keys = System.Windows.Forms.Keys;

namespace GTA
{
    public enum Gender { Male, Female }
    public enum RelationshipGroup { CivMale, Civillian_Male = CivMale, Player, Cop, Criminal, Special }
    public enum Relationship { Companion, Respect, Dislike, Hate }
    public enum Weapon { Unarmed = 0, Handgun_Glock = 7, Pistol_Glock = 7, Handgun_DesertEagle = 9, SMG_Uzi = 11, AssaultRifle_M4 = 15, Rifle_M4 = 15, Episodic_7 = 22 }
    public enum VehicleSeat { AnyPassengerSeat = -2, Driver = -1, RightFront = 0, LeftRear = 1, RightRear = 2 }
    public enum VehicleDoor { Trunk }
    public enum Bone { Head, LeftHand, RightHand }
    public enum ShootMode { Burst, Stupid, AimAtRandomBodyPartUntilTargetResistsThenAimAtHead, BreakAfterTargetDead, ShootCharExtended }
    [Flags] public enum AnimationFlags { Unknown01 = 1, Loop = 2, Unknown05 = 16 }
    public enum BlipDisplay { Hidden, ArrowOnly, ArrowAndMap }
    public enum BlipColor { }
    public enum GameKey { Sprint = 1, Aim = 87 }
    public enum FontScaling { FontSize, ScreenUnits }
    public enum GameEpisode { EpisodeTBOGT = 2 }
    public enum GameVersion { }
    public delegate void KeyPressDelegate();
    public delegate void KeyEventHandler(object sender, KeyEventArgs e);
    public delegate void GraphicsEventHandler(object sender, GraphicsEventArgs e);

    public struct Vector3
    {
        public float X, Y, Z;
        public Vector3(float x, float y, float z) { X = x; Y = y; Z = z; }
        public float DistanceTo(Vector3 v) => (float)Math.Sqrt((X - v.X) * (X - v.X) + (Y - v.Y) * (Y - v.Y) + (Z - v.Z) * (Z - v.Z));
        public float DistanceTo2D(Vector3 v) => (float)Math.Sqrt((X - v.X) * (X - v.X) + (Y - v.Y) * (Y - v.Y));
        public Vector3 Around(float distance)
        {
            double a = (Host.Current?.Random ?? new Random()).NextDouble() * 2 * Math.PI;
            return new Vector3(X + distance * (float)Math.Cos(a), Y + distance * (float)Math.Sin(a), Z);
        }
        public static bool operator ==(Vector3 a, Vector3 b) => a.X == b.X && a.Y == b.Y && a.Z == b.Z;
        public static bool operator !=(Vector3 a, Vector3 b) => !(a == b);
        public override bool Equals(object o) => o is Vector3 v && v == this;
        public override int GetHashCode() => X.GetHashCode() ^ Y.GetHashCode() * 31 ^ Z.GetHashCode() * 17;
        public override string ToString() => string.Format(CultureInfo.InvariantCulture, "{0:0.##}, {1:0.##}, {2:0.##}", X, Y, Z);
    }

    public struct Model
    {
        static readonly Dictionary<int, string> names = new Dictionary<int, string>();
        public int Hash { get; }
        public Model(int hash) { Hash = hash; }
        public Model(string name)
        {
            uint h = 0;
            foreach (char c in name.ToLowerInvariant()) { h += c; h += h << 10; h ^= h >> 6; }
            h += h << 3; h ^= h >> 11; h += h << 15;
            Hash = unchecked((int)h);
            lock (names) names[Hash] = name.ToUpperInvariant();
        }
        /// <summary>
        /// This stub only checks that the hash is not zero, while ScriptHookDotNet asks the game
        /// whether the model exists.
        /// </summary>
        public bool isValid => Hash != 0;
        public static Model BasicPoliceCarModel => new Model("POLICE");
        public static Model CurrentPoliceCarModel => new Model("POLICE");
        public static implicit operator Model(string name) => new Model(name);
        public static bool operator ==(Model a, Model b) => a.Hash == b.Hash;
        public static bool operator !=(Model a, Model b) => a.Hash != b.Hash;
        public override bool Equals(object o) => o is Model m && m.Hash == Hash;
        public override int GetHashCode() => Hash;
        public override string ToString() { lock (names) return names.TryGetValue(Hash, out var n) ? n : "0x" + Hash.ToString("X8"); }
    }

    public class AnimationSet
    {
        public string Name { get; }
        public AnimationSet(string name) { Name = name; }
    }

    public class Font
    {
        public Font() { }
        /// <summary>
        /// This stub ignores both arguments, so every font is the same, while the library's Font
        /// keeps its size and scaling for drawing text.
        /// </summary>
        public Font(float size, FontScaling scaling) { }
    }

    public class SkinTemplate { }
    public class Skin
    {
        public SkinTemplate Template { get; set; } = new SkinTemplate();
        public static implicit operator SkinTemplate(Skin s) => s.Template;
    }

    public class Texture
    {
        public string Name { get; }
        public byte[] Data { get; }
        public Texture(string name, byte[] data) { Name = name; Data = data; }
    }

    public class DecisionMaker
    {
        public enum CopyTemplate { Cop, CopOnFoot, Swat }
        readonly string kind;
        DecisionMaker(string kind) { this.kind = kind; }
        public static DecisionMaker CopyCombat(CopyTemplate t) => new DecisionMaker("combat " + t);
        public static DecisionMaker CopyBehavior(CopyTemplate t) => new DecisionMaker("behavior " + t);
        public void ApplyTo(Ped ped) => ped.DecisionMakers.Add(kind);
    }

    public class KeyEventArgs : EventArgs
    {
        public Keys Key { get; }
        public KeyEventArgs(Keys key) { Key = key; }
    }

    public class GraphicsEventArgs : EventArgs
    {
        public Graphics Graphics { get; }
        public GraphicsEventArgs(Graphics g) { Graphics = g; }
    }

    /// <summary>Collects what the scripts draw in one frame; the host prints what changed.</summary>
    public class Graphics
    {
        internal readonly List<string> Lines = new List<string>();
        public FontScaling Scaling { get; set; }
        static string N(float f) => f.ToString("0.###", CultureInfo.InvariantCulture);
        static string R(RectangleF r) => N(r.X) + "," + N(r.Y) + " " + N(r.Width) + "x" + N(r.Height);
        /// <summary>
        /// The font argument is ignored here, while the library uses it to size the drawn text.
        /// </summary>
        public void DrawText(string text, float x, float y, Color color, Font font) => Lines.Add("[draw] \"" + text + "\" at " + N(x) + "," + N(y) + " " + color.Name);
        public void DrawText(string text, RectangleF rect) => Lines.Add("[draw] \"" + text + "\" in " + R(rect));
        public void DrawRectangle(float x, float y, float w, float h, Color color) => Lines.Add("[draw] rectangle " + R(new RectangleF(x, y, w, h)) + " " + color.Name);
        public void DrawSprite(Texture texture, RectangleF rect, Color color) => Lines.Add("[sprite] " + (texture?.Name ?? "(no texture)") + " at " + R(rect) + " " + color.Name);
    }

    /// <summary>Prints itself when it goes on, moves while on, or goes off.</summary>
    public class Light
    {
        Vector3 position; bool enabled; string shown = "off";
        public Vector3 Position { get => position; set { position = value; Show(); } }
        /// <summary>
        /// Color, Range and Intensity are only stored and never printed, while in the game they
        /// shape the light that is drawn.
        /// </summary>
        public Color Color { get; set; }
        public float Range { get; set; }
        public float Intensity { get; set; }
        public bool Enabled { get => enabled; set { enabled = value; Show(); } }
        public void Disable() => Enabled = false;
        void Show()
        {
            string s = enabled ? "on at " + position : "off";
            if (s != shown) Host.Current.Print("light", (shown = s) == "off" ? "off at " + position : s);
        }
    }

    /// <summary>Prints itself whenever what the player sees of it changes.</summary>
    public class Checkpoint : @base.Object
    {
        readonly int id = Host.Current.NextHandle();
        Vector3 position; Color color; float diameter; bool visible; string shown = "hidden";
        public Vector3 Position { get => position; set { position = value; Show(); } }
        public Color Color { get => color; set { color = value; Show(); } }
        public float Diameter { get => diameter; set { diameter = value; Show(); } }
        public bool Visible { get => visible; set { visible = value; Show(); } }
        public void Disable() => Visible = false;
        public override bool Exists() => true;
        void Show()
        {
            string s = visible ? "at " + position + " diameter " + diameter.ToString(CultureInfo.InvariantCulture) + " " + color.Name : "hidden";
            if (s != shown) Host.Current.Print("checkpoint", "#" + id + " " + (shown = s));
        }
    }

    public class Blip : @base.Object
    {
        readonly int id = Host.Current.NextHandle();
        readonly Entity target; readonly Vector3 place; bool deleted;
        bool friendly = true, near, route; BlipDisplay display = BlipDisplay.ArrowAndMap; BlipColor color;
        Blip(Entity target, Vector3 place)
        {
            this.target = target; this.place = place;
            Host.Current.Print("blip", "#" + id + " added on " + (target?.ToString() ?? place.ToString()));
        }
        public static Blip AddBlip(Entity target) => new Blip(target, default);
        public static Blip AddBlip(Vector3 place) => new Blip(null, place);
        public Vector3 Position => target?.Position ?? place;
        public bool Friendly { get => friendly; set => Set(ref friendly, value, "Friendly"); }
        public bool ShowOnlyWhenNear { get => near; set => Set(ref near, value, "ShowOnlyWhenNear"); }
        public bool RouteActive { get => route; set => Set(ref route, value, "RouteActive"); }
        public BlipDisplay Display { get => display; set => Set(ref display, value, "Display"); }
        public BlipColor Color { get => color; set => Set(ref color, value, "Color"); }
        public override bool Exists() => !deleted;
        public void Delete() { if (!deleted) Host.Current.Print("blip", "#" + id + " deleted"); deleted = true; }
        void Set<T>(ref T field, T value, string name)
        {
            if (!EqualityComparer<T>.Default.Equals(field, value)) Host.Current.Print("blip", "#" + id + " " + name + " " + value);
            field = value;
        }
    }
}
