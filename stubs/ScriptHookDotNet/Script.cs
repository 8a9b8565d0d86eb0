// Stand-in for the game's .NET script host: Script, its settings and resources, Game, World and Native.Function.
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Resources;
using Keys = System.Windows.Forms.Keys;

namespace GTA
{
    public abstract class Script
    {
        internal static string loadingFile;
        internal readonly List<(Keys key, bool shift, bool ctrl, bool alt, KeyPressDelegate action)> binds = new List<(Keys, bool, bool, bool, KeyPressDelegate)>();
        internal int nextTick;
        internal bool stopped;
        public int Interval { get; set; } = 100;
        public event EventHandler Tick;
        public event KeyEventHandler KeyDown;
        public event GraphicsEventHandler PerFrameDrawing;
        public Player Player => Host.Current.Player;
        public SettingsFile Settings { get; }
        public ScriptResources Resources { get; }
        protected Script()
        {
            var file = loadingFile ?? GetType().Assembly.Location;
            var name = Path.GetFileNameWithoutExtension(file);
            if (name.EndsWith(".net", StringComparison.OrdinalIgnoreCase)) name = name.Substring(0, name.Length - 4);
            Settings = new SettingsFile(Path.Combine(Path.GetDirectoryName(file), name + ".ini"));
            Resources = new ScriptResources(GetType().Assembly);
        }
        public void BindKey(Keys key, KeyPressDelegate action) => BindKey(key, false, false, false, action);
        public void BindKey(Keys key, bool shift, bool ctrl, bool alt, KeyPressDelegate action) => binds.Add((key, shift, ctrl, alt, action));
        public void UnbindKey(Keys key) => binds.RemoveAll(b => b.key == key);
        public void Wait(int ms) => Host.Current.Sleep(ms);
        public static bool Exists(@base.Object o) => o != null && o.Exists();
        internal bool ticking;
        internal bool HasTick => Tick != null;
        internal bool HasKeyDown => KeyDown != null;
        internal void RaiseTick() { ticking = true; try { Tick?.Invoke(this, EventArgs.Empty); } finally { ticking = false; } }
        internal void RaiseKeyDown(Keys key) => KeyDown?.Invoke(this, new KeyEventArgs(key));
        internal void RaisePerFrameDrawing(Graphics g) => PerFrameDrawing?.Invoke(this, new GraphicsEventArgs(g));
    }

    /// <summary>The script's .ini: [CATEGORY] lines, then Name=Value lines.</summary>
    public class SettingsFile
    {
        readonly string path;
        readonly Dictionary<string, Dictionary<string, string>> data = new Dictionary<string, Dictionary<string, string>>(StringComparer.OrdinalIgnoreCase);
        public SettingsFile(string path)
        {
            this.path = path;
            var section = "";
            if (File.Exists(path))
                foreach (var raw in File.ReadAllLines(path))
                {
                    var line = raw.Trim();
                    int eq = line.IndexOf('=');
                    if (line.StartsWith("[") && line.EndsWith("]")) section = line.Substring(1, line.Length - 2).Trim();
                    else if (eq > 0) SetValue(line.Substring(0, eq).Trim(), section, line.Substring(eq + 1).Trim());
                }
        }
        string Get(string name, string category) => data.TryGetValue(category, out var s) && s.TryGetValue(name, out var v) ? v : null;
        public bool GetValueBool(string name, string category, bool defaultValue)
        {
            var v = Get(name, category);
            return bool.TryParse(v, out var b) ? b : int.TryParse(v, out var i) ? i != 0 : defaultValue;
        }
        public int GetValueInteger(string name, string category, int defaultValue) => int.TryParse(Get(name, category), out var i) ? i : defaultValue;
        public string GetValueString(string name, string category, string defaultValue) => Get(name, category) ?? defaultValue;
        /// <summary>A key name, with modifiers before it joined by '+' (Shift, Ctrl or Control, Alt).</summary>
        public Keys GetValueKey(string name, string category, Keys defaultValue) =>
            Enum.TryParse(string.Join(",", (Get(name, category) ?? "").Split('+').Select(k => k.Trim().Equals("Ctrl", StringComparison.OrdinalIgnoreCase) ? "Control" : k.Trim())), true, out Keys k) && k != Keys.None ? k : defaultValue;
        public void SetValue(string name, string category, object value)
        {
            if (!data.TryGetValue(category, out var s)) data[category] = s = new Dictionary<string, string>(StringComparer.OrdinalIgnoreCase);
            s[name] = Convert.ToString(value, System.Globalization.CultureInfo.InvariantCulture);
        }
        public void Save() => File.WriteAllLines(path, data.SelectMany(s => new[] { "[" + s.Key + "]" }.Concat(s.Value.Select(v => v.Key + "=" + v.Value))));
    }

    public class ScriptResources
    {
        readonly Assembly assembly;
        public ScriptResources(Assembly assembly) { this.assembly = assembly; }
        /// <summary>A manifest resource whose name ends with the name, else an entry of a .resources file named like it.</summary>
        public Texture GetTexture(string name)
        {
            var names = assembly.GetManifestResourceNames();
            var file = names.FirstOrDefault(n => n.EndsWith(name, StringComparison.OrdinalIgnoreCase));
            if (file != null)
                using (var s = assembly.GetManifestResourceStream(file)) { var m = new MemoryStream(); s.CopyTo(m); return new Texture(name, m.ToArray()); }
            var key = Path.GetFileNameWithoutExtension(name);
            foreach (var res in names.Where(n => n.EndsWith(".resources")))
                using (var r = new ResourceReader(assembly.GetManifestResourceStream(res)))
                {
                    var e = r.GetEnumerator();
                    while (e.MoveNext())
                        if (string.Equals((string)e.Key, key, StringComparison.OrdinalIgnoreCase))
                        {
                            r.GetResourceData((string)e.Key, out _, out var bytes);
                            return new Texture(name, bytes);
                        }
                }
            return null;
        }
    }

    public class GameConsole
    {
        public void Print(string text) => Host.Current.Print("console", text);
    }

    public static class Game
    {
        static Host H => Host.Current;
        public static Player LocalPlayer => H.Player;
        public static string InstallFolder => H.GameFolder;
        public static int GameTime => H.GameTime;
        public static GameConsole Console { get; } = new GameConsole();
        /// <summary>
        /// CurrentEpisode and Version are always the enum default in this stub, whatever game is
        /// running, while the real host reports the episode and game version actually running.
        /// </summary>
        public static GameEpisode CurrentEpisode => default;
        public static GameVersion Version => default;
        public static float WantedMultiplier { get => H.WantedMultiplier; set => H.WantedMultiplier = value; }
        public static void DisplayText(string text) => H.Print("text", text);
        public static bool isKeyPressed(Keys key) => H.HeldKeys.Contains(key);
        public static bool isGameKeyPressed(GameKey key) => H.HeldGameKeys.Contains(key);
        public static void WaitInCurrentScript(int ms) => H.Sleep(ms);
        public static void FadeScreenOut(int ms, bool wait) { H.Print("world", "screen fades out"); if (wait) H.Sleep(ms); }
        public static void FadeScreenIn(int ms, bool wait) { H.Print("world", "screen fades in"); if (wait) H.Sleep(ms); }
        public static Blip GetWaypoint() => H.Waypoint;
    }

    public static class World
    {
        static Host H => Host.Current;
        public static Ped CreatePed(Model model, Vector3 position, RelationshipGroup group) { var p = CreatePed(model, position); if (p != null) p.RelationshipGroup = group; return p; }
        public static Ped CreatePed(Model model, Vector3 position) => H.Add(new Ped(model, position));
        public static Ped CreatePed(Vector3 position) => CreatePed(position, Gender.Male);
        public static Ped CreatePed(Vector3 position, Gender gender)
        {
            var p = new Ped(gender == Gender.Female ? "F_Y_STREET_01" : "M_Y_STREET_04", position) { Gender = gender };
            return H.Add(p);
        }
        public static Vehicle CreateVehicle(Model model, Vector3 position) => H.Add(new Vehicle(model, position));
        public static Object CreateObject(Model model, Vector3 position) => H.Add(new Object(model, position));
        public static Ped[] GetPeds(Vector3 position, float radius) => Near<Ped>(position, radius).ToArray();
        public static Vehicle[] GetVehicles(Vector3 position, float radius) => Near<Vehicle>(position, radius).ToArray();
        public static Vehicle GetClosestVehicle(Vector3 position, float radius) => Near<Vehicle>(position, radius).OrderBy(v => v.Position.DistanceTo(position)).FirstOrDefault();
        public static Object[] GetAllObjects() => H.Entities.OfType<Object>().ToArray();
        /// <summary>
        /// GetNextPositionOnStreet and GetNextPositionOnPavement give back the position they are
        /// given in this stub, with no search at all, while the real host asks the game for a
        /// nearby point on a street or pavement.
        /// </summary>
        public static Vector3 GetNextPositionOnStreet(Vector3 position) => position;
        public static Vector3 GetNextPositionOnPavement(Vector3 position) => position;
        public static Vector3 GetPositionAround(Vector3 position, float distance) => position.Around(distance);
        /// <summary>
        /// UnlockAllIslands has an empty body in this stub, so no area of the map changes, while
        /// the real host unlocks the game's islands.
        /// </summary>
        public static void UnlockAllIslands() { }
        static IEnumerable<T> Near<T>(Vector3 p, float radius) where T : Entity => H.Entities.OfType<T>().Where(e => e.Position.DistanceTo(p) <= radius);
    }
}

namespace GTA.Native
{
    public class Parameter
    {
        public object Value { get; internal set; }
        internal Parameter(object value) { Value = value; }
        public static implicit operator Parameter(int v) => new Parameter(v);
        public static implicit operator Parameter(float v) => new Parameter(v);
        public static implicit operator Parameter(double v) => new Parameter(v);
        public static implicit operator Parameter(bool v) => new Parameter(v);
        public static implicit operator Parameter(string v) => new Parameter(v);
        public static implicit operator Parameter(@base.Object v) => new Parameter(v);
        public override string ToString() => Value is string s ? "\"" + s + "\"" : Convert.ToString(Value, System.Globalization.CultureInfo.InvariantCulture) ?? "null";
    }

    /// <summary>An out argument of a native: the native fills Value with an entity of the type.</summary>
    public class Pointer : Parameter
    {
        readonly Type type;
        Pointer(Type type) : base(null) { this.type = type; }
        public static implicit operator Pointer(Type type) => new Pointer(type);
        public override string ToString() => "&" + type.Name;
    }

    public static class Function
    {
        /// <summary>
        /// Unlike the real host, which passes each native call on to the game, this stub only
        /// prints the call and acts on the few natives named in Run's switch; any other name
        /// answers null, so Call&lt;T&gt; returns default(T) for it.
        /// </summary>
        public static void Call(string name, params Parameter[] args) => Run(name, args);
        public static T Call<T>(string name, params Parameter[] args)
        {
            var r = Run(name, args);
            return r == null ? default(T) : r is T t ? t : (T)Convert.ChangeType(r, typeof(T));
        }

        static int Int(Parameter p) => unchecked((int)Convert.ToInt64(p.Value));
        static Vector3 At(Parameter[] a, int i) => new Vector3(Convert.ToSingle(a[i].Value), Convert.ToSingle(a[i + 1].Value), Convert.ToSingle(a[i + 2].Value));

        /// <summary>Prints the call; the natives whose answers the scripts read act on the world, the rest answer nothing.</summary>
        static object Run(string name, Parameter[] a)
        {
            var h = Host.Current;
            h.Print("native", name + string.Concat(a.Select(p => " " + p)));
            var ped = a.Length > 0 ? a[0].Value as Ped : null;
            var veh = a.Length > 0 ? a[0].Value as Vehicle : null;
            switch (name)
            {
                case "REQUEST_MODEL": h.LoadedModels.Add(Int(a[0])); return null;
                case "HAS_MODEL_LOADED": return h.LoadedModels.Contains(Int(a[0]));
                case "CREATE_CAR": a[4].Value = World.CreateVehicle(new Model(Int(a[0])), At(a, 1)); return null;
                case "CREATE_EMERGENCY_SERVICES_CAR_RETURN_DRIVER":
                case "CREATE_EMERGENCY_SERVICES_CAR_THEN_WALK":
                    if (!h.LoadedModels.Contains(Int(a[0])) || h.PedPoolFull) return false;
                    var car = World.CreateVehicle(new Model(Int(a[0])), At(a, 1));
                    Model crew = car.Model == "AMBULANCE" ? "M_Y_PMEDIC" : "M_Y_COP";
                    var driver = World.CreatePed(crew, car.Position, RelationshipGroup.Cop);
                    var buddy = World.CreatePed(crew, car.Position, RelationshipGroup.Cop);
                    driver.WarpIntoVehicle(car, VehicleSeat.Driver);
                    buddy.WarpIntoVehicle(car, VehicleSeat.RightFront);
                    a[4].Value = car; a[5].Value = driver; a[6].Value = buddy;
                    return true;
                case "SWITCH_CAR_SIREN": if (veh != null) veh.SirenActive = Convert.ToBoolean(a[1].Value); return null;
                case "IS_CAR_SIREN_ON": return veh?.SirenActive;
                case "SET_CURRENT_CHAR_WEAPON": ped?.Weapons.Select((Weapon)Int(a[1])); return null;
                case "TASK_PLAY_ANIM_WITH_ADVANCED_FLAGS": ped?.Animation.Play(new AnimationSet(Convert.ToString(a[2].Value)), Convert.ToString(a[1].Value), 0, 0); return null;
                case "IS_CHAR_ARMED": return ped != null && ped.Weapons.CurrentType != Weapon.Unarmed;
                case "IS_PED_JACKING": return ped != null && h.GameTime < ped.jackingUntil;
                case "PRINT_STRING_WITH_LITERAL_STRING_NOW": h.Print("text", Convert.ToString(a[1].Value)); return null;
            }
            return null;
        }
    }
}
