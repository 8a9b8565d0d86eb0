// Stand-in for the game and its .NET script host: the world, the frame loop that runs the scripts, and the console program.
using System;
using System.Collections.Generic;
using System.Globalization;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Threading;
using Keys = System.Windows.Forms.Keys;

namespace GTA
{
    public class Host
    {
        public const int FrameMs = 25;
        public static Host Current { get; private set; }
        public readonly List<string> Log = new List<string>();
        public readonly List<Script> Scripts = new List<Script>();
        public readonly List<Entity> Entities = new List<Entity>();
        public readonly HashSet<Keys> HeldKeys = new HashSet<Keys>();
        public readonly HashSet<GameKey> HeldGameKeys = new HashSet<GameKey>();
        public readonly HashSet<int> LoadedModels = new HashSet<int>();
        public readonly Random Random = new Random(1);
        public string GameFolder { get; }
        public int GameTime { get; private set; }
        public Player Player { get; }
        public Blip Waypoint { get; set; }
        public float WantedMultiplier { get; set; } = 1;
        int handles;
        List<string> drawn = new List<string>();

        public Host(string gameFolder)
        {
            Current = this;
            GameFolder = gameFolder;
            Player = new Player(Add(new Ped("PLAYER", new Vector3(100, 1200, 15))));
        }

        public void Print(string tag, string text) => Print("[" + tag + "] " + text);
        readonly List<string> shown = new List<string>();
        /// <summary>Every line goes to Log; the console leaves out a line repeating the one before it, or a native call among the last few shown.</summary>
        void Print(string line)
        {
            lock (Log)
            {
                Log.Add(line);
                if (shown.LastOrDefault() == line || line.StartsWith("[native]") && shown.Contains(line)) return;
                System.Console.WriteLine(line);
                shown.Add(line);
                if (shown.Count > 8) shown.RemoveAt(0);
            }
        }
        internal int NextHandle() => ++handles;
        /// <summary>While true the game makes no peds: creating one gives null.</summary>
        public bool PedPoolFull { get; set; }
        internal T Add<T>(T e) where T : Entity
        {
            if (PedPoolFull && e is Ped) return null;
            Entities.Add(e);
            if (Player != null) Print("world", "created " + e.Describe());
            return e;
        }
        internal void Remove(Entity e)
        {
            if (e.deleted) return;
            e.deleted = true; Entities.Remove(e); Player.Group.RemoveMember(e as Ped);
            Print("world", "deleted " + e);
        }
        public Entity FindByHandle(int handle) => Entities.FirstOrDefault(e => e.Handle == handle);

        public void LoadScripts(string scriptFile) => LoadScripts(Assembly.LoadFrom(scriptFile), scriptFile);
        public void LoadScripts(Assembly asm, string scriptFile)
        {
            Type[] types;
            try { types = asm.GetTypes(); } catch (ReflectionTypeLoadException e) { types = e.Types.Where(t => t != null).ToArray(); }
            Script.loadingFile = Path.GetFullPath(scriptFile);
            try
            {
                foreach (var t in types.Where(t => t.IsSubclassOf(typeof(Script)) && !t.IsAbstract))
                {
                    var ctor = t.GetConstructor(BindingFlags.Instance | BindingFlags.Public | BindingFlags.NonPublic, null, Type.EmptyTypes, null);
                    if (ctor == null) continue;
                    try
                    {
                        var s = (Script)ctor.Invoke(null);
                        s.nextTick = GameTime + s.Interval;
                        Scripts.Add(s);
                    }
                    catch (TargetInvocationException e) { Error(t.Name, e.InnerException); }
                }
            }
            finally { Script.loadingFile = null; }
            Print("host", Scripts.Count + " scripts running from " + Path.GetFileName(scriptFile));
        }

        void Error(string who, Exception e) => Print("error", who + ": " + e.GetType().Name + ": " + e.Message + " " + e.StackTrace?.Split('\n').FirstOrDefault()?.Trim());

        /// <summary>
        /// Each handler runs on a worker thread of its own while the host waits: one thread runs at a time. A script's Wait
        /// parks its worker until that much game time has passed; meanwhile the host goes on (keys, other scripts, frames).
        /// </summary>
        sealed class Worker
        {
            [ThreadStatic] internal static Worker current;
            internal readonly Host host;
            internal readonly SemaphoreSlim go = new SemaphoreSlim(0);
            internal Script script; internal Action job; internal int wake;
            internal Worker(Host host) { this.host = host; new Thread(Loop) { IsBackground = true }.Start(); }
            void Loop()
            {
                current = this;
                while (true)
                {
                    go.Wait();
                    try { job(); } catch (Exception e) { script.stopped = true; host.Error(script.GetType().Name + " stopped", e); }
                    job = null; host.idle.Push(this); host.back.Release();
                }
            }
            internal void Park(int ms) { wake = host.GameTime + Math.Max(ms, 0); host.parked.Add(this); host.back.Release(); go.Wait(); }
        }
        readonly SemaphoreSlim back = new SemaphoreSlim(0);
        readonly Stack<Worker> idle = new Stack<Worker>();
        readonly List<Worker> parked = new List<Worker>();

        void Dispatch(Script s, Action job)
        {
            if (s.stopped) return;
            var w = idle.Count > 0 ? idle.Pop() : new Worker(this);
            w.script = s; w.job = job; w.go.Release(); back.Wait();
        }

        /// <summary>A script's Wait: inside a handler it parks the handler; elsewhere the game runs on for that long.</summary>
        internal void Sleep(int ms)
        {
            var w = Worker.current;
            if (w != null && w.host == this) w.Park(ms); else Wait(ms);
        }

        /// <summary>Lets time pass frame by frame: waiting handlers resume when due, ticks at each script's Interval, PerFrameDrawing every frame.</summary>
        public void Wait(int ms)
        {
            int end = GameTime + ms;
            while (GameTime < end)
            {
                // Game time moves in fixed 25 ms frames, so a wait of 60 ms runs three frames and
                // ends at 75 ms; in the game each frame lasts as long as it takes.
                GameTime += FrameMs;
                foreach (var w in parked.Where(w => w.wake <= GameTime).OrderBy(w => w.wake).ToList()) { parked.Remove(w); w.go.Release(); back.Wait(); }
                foreach (var s in Scripts.ToList())
                    if (GameTime >= s.nextTick && s.HasTick && !s.ticking) { Dispatch(s, s.RaiseTick); s.nextTick = GameTime + s.Interval; }
                var g = new Graphics();
                foreach (var s in Scripts.Where(s => !s.stopped).ToList())
                    try { s.RaisePerFrameDrawing(g); } catch (Exception e) { s.stopped = true; Error(s.GetType().Name + " stopped", e); }
                foreach (var line in g.Lines.Where(l => !drawn.Contains(l))) Print(line);
                drawn = g.Lines;
            }
        }

        public void Hold(Keys key) => HeldKeys.Add(key);
        public void Release(Keys key) => HeldKeys.Remove(key);
        public void HoldGameKey(GameKey key) => HeldGameKeys.Add(key);
        public void ReleaseGameKey(GameKey key) => HeldGameKeys.Remove(key);

        /// <summary>Key down and up: KeyDown of every script, then the key bindings with exactly these modifiers.</summary>
        public void Press(Keys key, bool shift = false, bool ctrl = false, bool alt = false)
        {
            var down = new[] { key, shift ? Keys.ShiftKey : key, ctrl ? Keys.ControlKey : key, alt ? Keys.Menu : key }.Distinct().Where(HeldKeys.Add).ToList();
            foreach (var s in Scripts.Where(s => s.HasKeyDown).ToList()) Dispatch(s, () => s.RaiseKeyDown(key));
            foreach (var s in Scripts.ToList())
                foreach (var b in s.binds.Where(b => b.key == key && b.shift == shift && b.ctrl == ctrl && b.alt == alt).ToList())
                    Dispatch(s, () => b.action());
            foreach (var k in down) HeldKeys.Remove(k);
        }

        public void Aim(Ped ped)
        {
            Player.target = ped;
            if (ped != null) HoldGameKey(GameKey.Aim); else ReleaseGameKey(GameKey.Aim);
            Print("world", "player aims at " + (ped?.ToString() ?? "nothing"));
        }

        public void SetHealth(Entity e, int health)
        {
            if (e is Ped p && health < p.Health && Player.GetTargetedPed() == p) p.DamagedBy.Add(Player.Character);
            e.Health = health;
            Print("world", e + " health " + health);
        }

        public void Move(Vector3 position)
        {
            var v = Player.Character.CurrentVehicle;
            if (v != null) v.Position = position; else Player.Character.Position = position;
            Print("world", "player at " + position);
        }

        /// <summary>Into the driver's seat of the nearest vehicle; a driver already there is pulled out (a jacking).</summary>
        public void Enter()
        {
            var me = Player.Character;
            var v = World.GetClosestVehicle(me.Position, 10);
            if (v == null) { Print("world", "no vehicle near"); return; }
            var driver = v.GetPedOnSeat(VehicleSeat.Driver);
            if (driver != null) { driver.LeaveVehicle(); me.jackingUntil = GameTime + 1000; }
            // The player is put straight into the seat with no walking to the door or entry
            // animation, unlike the game.
            me.WarpIntoVehicle(v, VehicleSeat.Driver);
            Print("world", "player enters " + v + " " + v.Model + (driver != null ? ", pulling out " + driver : ""));
        }

        public void Exit()
        {
            var v = Player.Character.CurrentVehicle;
            Player.Character.LeaveVehicle();
            Print("world", v == null ? "player is on foot" : "player leaves " + v);
        }

        public void List()
        {
            Print("world", "time " + GameTime + " ms, money " + Player.Money + ", wanted " + Player.WantedLevel);
            foreach (var e in Entities)
            {
                var p = e as Ped; var v = e as Vehicle;
                Print("world", e.Describe() + (p == Player.Character ? " (player)" : "")
                    + (p?.CurrentVehicle != null ? " in " + p.CurrentVehicle : "")
                    + (p != null && p.Weapons.CurrentType != Weapon.Unarmed ? " holding " + p.Weapons.CurrentType : "")
                    + v?.State);
            }
        }

        static Vector3 At(string[] a, int i) => new Vector3(float.Parse(a[i], CultureInfo.InvariantCulture), float.Parse(a[i + 1], CultureInfo.InvariantCulture), float.Parse(a[i + 2], CultureInfo.InvariantCulture));

        /// <summary>One typed command; false on quit.</summary>
        public bool Run(string commandLine)
        {
            var a = commandLine.Split(new[] { ' ', '\t' }, StringSplitOptions.RemoveEmptyEntries);
            if (a.Length == 0) return true;
            try
            {
                switch (a[0].ToLowerInvariant())
                {
                    case "press": Press((Keys)Enum.Parse(typeof(Keys), a[1], true), a.Contains("shift"), a.Contains("ctrl"), a.Contains("alt")); break;
                    case "hold":
                    case "release":
                        bool hold = a[0].ToLowerInvariant() == "hold";
                        if (Enum.TryParse(a[1], true, out GameKey gk) && !Enum.TryParse(a[1], true, out Keys _)) { if (hold) HoldGameKey(gk); else ReleaseGameKey(gk); }
                        else { var k = (Keys)Enum.Parse(typeof(Keys), a[1], true); if (hold) Hold(k); else Release(k); }
                        break;
                    case "wait": Wait(int.Parse(a[1])); break;
                    case "move": Move(At(a, 1)); break;
                    case "enter": Enter(); break;
                    case "exit": Exit(); break;
                    case "ped": World.CreatePed(a[1], At(a, 2)); break;
                    case "car":
                        var car = World.CreateVehicle(a[1], At(a, 2));
                        if (a.Length > 5 && a[5] == "driver") World.CreatePed("M_Y_STREET_04", car.Position).WarpIntoVehicle(car, VehicleSeat.Driver);
                        break;
                    case "aim": Aim(FindByHandle(int.Parse(a[1])) as Ped); break;
                    case "health": SetHealth(FindByHandle(int.Parse(a[1])), int.Parse(a[2])); break;
                    case "list": List(); break;
                    case "quit": return false;
                    default: Print("host", "unknown command: " + a[0]); break;
                }
            }
            catch (Exception e) when (!(e is OutOfMemoryException)) { Print("host", "cannot do that: " + e.Message); }
            return true;
        }
    }

    static class HostProgram
    {
        /// <summary>mono ScriptHookDotNet.exe GAMEFOLDER: loads GAMEFOLDER/scripts/*.net.dll, lets a second of game time pass, then reads commands, one a line.</summary>
        static void Main(string[] args)
        {
            var folder = Path.GetFullPath(args.Length > 0 ? args[0] : ".");
            Directory.SetCurrentDirectory(folder);
            var host = new Host(folder);
            var scripts = Path.Combine(folder, "scripts");
            if (Directory.Exists(scripts))
                foreach (var f in Directory.GetFiles(scripts, "*.net.dll")) host.LoadScripts(f);
            // As in the game, the scripts run their first second before a player can press a key.
            host.Wait(1000);
            string line;
            while ((line = System.Console.ReadLine()) != null && host.Run(line)) { }
        }
    }
}
