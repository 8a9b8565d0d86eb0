// Stand-in for the game's world as the .NET script host shows it: peds, vehicles, objects and the player, with plain stored state.
using System;
using System.Collections.Generic;
using System.Linq;

namespace GTA.@base
{
    public abstract class Object
    {
        public abstract bool Exists();
    }
}

namespace GTA
{
    public abstract class Entity : @base.Object
    {
        Vector3 position;
        internal bool deleted;
        internal int Handle { get; }
        public int Id => Handle;
        public Model Model { get; set; }
        public virtual Vector3 Position { get => position; set => position = value; }
        public float Heading { get; set; }
        public int Health { get; set; }
        public bool FreezePosition { get; set; }
        public bool isRequiredForMission { get; set; }
        protected Entity(Model model, Vector3 position, int health)
        {
            Handle = Host.Current.NextHandle(); Model = model; this.position = position; Health = health;
        }
        public override bool Exists() => !deleted;
        public void NoLongerNeeded() { isRequiredForMission = false; Host.Current.Print("world", this + " no longer needed"); }
        public virtual void Delete() => Host.Current.Remove(this);
        public Vector3 GetOffsetPosition(Vector3 o)
        {
            double h = Heading * Math.PI / 180, c = Math.Cos(h), s = Math.Sin(h);
            var p = Position;
            return new Vector3(p.X + (float)(o.X * c - o.Y * s), p.Y + (float)(o.X * s + o.Y * c), p.Z + o.Z);
        }
        public override string ToString() => GetType().Name.ToLowerInvariant() + "#" + Handle;
        public string Describe() => this + " " + Model + " at " + Position + " heading " + Heading.ToString("0") + " health " + Health;
    }

    public class Object : Entity
    {
        Ped attachedTo;
        public bool Collision { get; set; }
        public Object(Model model, Vector3 position) : base(model, position, 1000) { }
        public override Vector3 Position { get => attachedTo?.Position ?? base.Position; set => base.Position = value; }
        /// <summary>
        /// Only the ped is kept: bone, offset and rotation are ignored, so the object reports the
        /// ped's own position, whereas in the game it is held at the given offset from that bone.
        /// </summary>
        public void AttachToPed(Ped ped, Bone bone, Vector3 offset, Vector3 rotation) => attachedTo = ped;
        public void Detach() { if (attachedTo != null) base.Position = attachedTo.Position; attachedTo = null; }
    }

    public class Vehicle : Entity
    {
        internal readonly Dictionary<VehicleSeat, Ped> seats = new Dictionary<VehicleSeat, Ped>();
        readonly HashSet<VehicleDoor> open = new HashSet<VehicleDoor>();
        public bool SirenActive { get; set; }
        public bool AllowSirenWithoutDriver { get; set; }
        public bool EngineRunning { get; set; } = true;
        public bool NeedsToBeHotwired { get; set; }
        public bool HazardLightsOn { get; set; }
        public bool isDriveable => Health > 0;
        public Vehicle(Model model, Vector3 position) : base(model, position, 1000) { }
        public Ped GetPedOnSeat(VehicleSeat seat) => seats.TryGetValue(seat, out var p) ? p : null;
        public bool isSeatFree(VehicleSeat seat) => GetPedOnSeat(seat) == null;
        public DoorState Door(VehicleDoor door) => new DoorState(this, door);
        public void SayAmbientSpeech(string phrase) => Host.Current.Print("speech", this + " " + phrase);
        /// <summary>
        /// Both this and the next method do nothing in this stub, so the vehicle stays exactly
        /// where it was put; in the game they move it to rest on the ground or onto the nearest
        /// road.
        /// </summary>
        public void PlaceOnGroundProperly() { }
        public void PlaceOnNextStreetProperly() { }
        public override void Delete() { foreach (var p in seats.Values.ToList()) p.LeaveVehicle(); base.Delete(); }
        public override string ToString() => "vehicle#" + Handle;
        internal string State => (SirenActive ? " siren on" : "") + string.Concat(open.Select(d => " " + d + " open"));

        public class DoorState
        {
            readonly Vehicle v; readonly VehicleDoor d;
            internal DoorState(Vehicle v, VehicleDoor d) { this.v = v; this.d = d; }
            public void Open() => v.open.Add(d);
            public void Close() => v.open.Remove(d);
        }
    }

    public class Ped : Entity
    {
        public Ped(Model model, Vector3 position) : base(model, position, 200) { Weapons = new WeaponCollection(this); Task = new Tasks(this); }
        public Vehicle CurrentVehicle { get; private set; }
        public override Vector3 Position { get => CurrentVehicle?.Position ?? base.Position; set { LeaveVehicle(); base.Position = value; } }
        public Gender Gender { get; set; }
        public int Armor { get; set; }
        public int Accuracy { get; set; }
        public string Voice { get; set; }
        public RelationshipGroup RelationshipGroup { get; set; }
        public readonly Dictionary<RelationshipGroup, Relationship> Relationships = new Dictionary<RelationshipGroup, Relationship>();
        public readonly List<string> DecisionMakers = new List<string>();
        public readonly HashSet<Ped> DamagedBy = new HashSet<Ped>();
        public WeaponCollection Weapons { get; }
        public Tasks Task { get; }
        public Animation Animation { get; } = new Animation();
        public Skin Skin { get; } = new Skin();
        public bool BlockPermanentEvents { get; set; }
        public bool BlockGestures { get; set; }
        public bool PreventRagdoll { get; set; }
        public bool Enemy { get; set; }
        public bool WantedByPolice { get; set; }
        public bool WillDoDrivebys { get; set; }
        public bool WillUseCarsInCombat { get; set; }
        public bool WillFlyThroughWindscreen { get; set; }
        public bool PriorityTargetForEnemies { get; set; }
        public bool isOnFire { get; set; }
        public bool isSwimming { get; set; }
        public bool isInCombat { get; set; }
        public bool isInMeleeCombat { get; set; }
        public bool isShooting { get; set; }
        public bool isGettingIntoAVehicle { get; set; }
        public bool isGettingUp { get; set; }
        internal int jackingUntil = -1;
        public bool isAlive => Health >= 1;
        public bool isDead => !isAlive;
        public bool isInjured => !isAlive;
        public bool isAliveAndWell => isAlive;
        public bool isInGroup => Host.Current.Player.Group.Members.Contains(this);
        /// <summary>
        /// Here a ped counts as on screen whenever it is within 150 units of the player, wherever
        /// the camera points; in the game this asks whether the ped is in the camera's view.
        /// </summary>
        public bool isOnScreen => Position.DistanceTo(Host.Current.Player.Character.Position) < 150;
        public bool isInVehicle() => CurrentVehicle != null;
        public void SayAmbientSpeech(string phrase) => Host.Current.Print("speech", this + " " + phrase);
        /// <summary>
        /// This and the next two do nothing in this stub; in the game they stop the ped's current
        /// speech, change how it finds its route and change its clothing.
        /// </summary>
        public void CancelAmbientSpeech() { }
        public void SetPathfinding(bool a, bool b, bool c) { }
        public void RandomizeOutfit() { }
        public void BecomeMissionCharacter() => isRequiredForMission = true;
        public void Die() => Health = 0;
        public void DropCurrentWeapon() => Weapons.Current.Remove();
        public void ChangeRelationship(RelationshipGroup group, Relationship r) => Relationships[group] = r;
        public bool HasBeenDamagedBy(Ped ped) => DamagedBy.Contains(ped);
        public bool HasBeenDamagedBy(Player player) => DamagedBy.Contains(player.Character);
        public Vector3 GetBonePosition(Bone bone) => GetOffsetPosition(new Vector3(bone == Bone.RightHand ? 0.3f : bone == Bone.LeftHand ? -0.3f : 0, 0, bone == Bone.Head ? 0.7f : 0.1f));
        public void WarpIntoVehicle(Vehicle v, VehicleSeat seat)
        {
            if (seat == VehicleSeat.AnyPassengerSeat)
                seat = new[] { VehicleSeat.RightFront, VehicleSeat.LeftRear, VehicleSeat.RightRear }.FirstOrDefault(v.isSeatFree);
            if (seat == VehicleSeat.AnyPassengerSeat) return;
            LeaveVehicle();
            v.GetPedOnSeat(seat)?.LeaveVehicle();
            v.seats[seat] = this; CurrentVehicle = v;
            var player = Host.Current.Player;
            if (player?.Character == this) player.LastVehicle = v;
        }
        internal void LeaveVehicle()
        {
            var v = CurrentVehicle;
            if (v == null) return;
            foreach (var s in v.seats.Where(s => s.Value == this).ToList()) v.seats.Remove(s.Key);
            CurrentVehicle = null; base.Position = v.GetOffsetPosition(new Vector3(-2, 0, 0)); Heading = v.Heading;
        }
        public override void Delete() { LeaveVehicle(); base.Delete(); }
        public static bool operator ==(Ped a, Ped b) => ReferenceEquals(a, b);
        public static bool operator !=(Ped a, Ped b) => !ReferenceEquals(a, b);
        public override bool Equals(object o) => ReferenceEquals(this, o);
        public override int GetHashCode() => Handle;
    }

    public class Player
    {
        internal Ped target;
        public Player(Ped character) { Character = character; Group = new Group(character); }
        public Ped Character { get; }
        public Group Group { get; }
        public Vehicle LastVehicle { get; internal set; }
        public Model Model { get => Character.Model; set { Character.Model = value; Character.Skin.Template = new SkinTemplate(); } }
        public bool CanControlCharacter { get; set; } = true;
        public int Money { get; set; }
        public int WantedLevel { get; set; }
        public Ped GetTargetedPed() => target != null && target.Exists() ? target : null;
        public bool isTargetting(Ped ped) => ped != null && GetTargetedPed() == ped;
    }

    public class Group
    {
        public Ped Leader { get; }
        public readonly List<Ped> Members = new List<Ped>();
        public float FormationSpacing { get; set; }
        public int Formation { get; set; }
        public int FollowStatus { get; set; }
        public Group(Ped leader) { Leader = leader; }
        /// <summary>
        /// neverLeave is ignored here, so every member is treated alike; in the game it keeps the
        /// ped from leaving the group.
        /// </summary>
        public void AddMember(Ped ped, bool neverLeave = false) { if (!Members.Contains(ped)) Members.Add(ped); }
        public void RemoveMember(Ped ped) => Members.Remove(ped);
    }

    public class Animation
    {
        internal string current;
        public void Play(AnimationSet set, string name, float speed, AnimationFlags flags) => current = set.Name + "/" + name;
        public bool isPlaying(AnimationSet set, string name) => string.Equals(current, set.Name + "/" + name, StringComparison.OrdinalIgnoreCase);
    }

    public class WeaponCollection
    {
        readonly Ped ped;
        readonly Dictionary<Weapon, WeaponSlot> slots = new Dictionary<Weapon, WeaponSlot>();
        internal WeaponCollection(Ped ped) { this.ped = ped; }
        public Weapon CurrentType { get; private set; }
        public WeaponSlot this[Weapon w] => slots.TryGetValue(w, out var s) ? s : slots[w] = new WeaponSlot(ped, w);
        public WeaponSlot Current => this[CurrentType];
        public WeaponSlot BaseballBat => this[(Weapon)1];
        public WeaponSlot Glock => this[Weapon.Handgun_Glock];
        public WeaponSlot DesertEagle => this[Weapon.Handgun_DesertEagle];
        public WeaponSlot BasicShotgun => this[(Weapon)10];
        public WeaponSlot Uzi => this[Weapon.SMG_Uzi];
        public WeaponSlot MP5 => this[(Weapon)12];
        public WeaponSlot AssaultRifle_AK47 => this[(Weapon)14];
        public WeaponSlot AssaultRifle_M4 => this[Weapon.AssaultRifle_M4];
        public void Select(Weapon w) => CurrentType = w;
        public void RemoveAll() { foreach (var s in slots.Values) s.Ammo = 0; CurrentType = Weapon.Unarmed; }
        internal void Given(Weapon w) { if (CurrentType == Weapon.Unarmed) CurrentType = w; }
        internal void Taken(Weapon w) { if (CurrentType == w) CurrentType = Weapon.Unarmed; }
    }

    /// <summary>One weapon of a ped: giving ammo to an unarmed ped puts the weapon in its hand.</summary>
    public class WeaponSlot : @base.Object
    {
        readonly Ped ped; readonly Weapon weapon; int ammo;
        internal WeaponSlot(Ped ped, Weapon weapon) { this.ped = ped; this.weapon = weapon; }
        public int Ammo
        {
            get => ammo;
            set { ammo = value; if (weapon == Weapon.Unarmed) return; if (value > 0) ped.Weapons.Given(weapon); else ped.Weapons.Taken(weapon); }
        }
        public int AmmoInClip { get; set; }
        public void Remove() => Ammo = 0;
        public override bool Exists() => ped.Exists();
    }

    /// <summary>Tasks given to a ped (or to a sequence), kept as text in the order given.</summary>
    public class Tasks
    {
        readonly Ped ped;
        public readonly List<string> Given = new List<string>();
        internal Tasks(Ped ped) { this.ped = ped; }
        public bool AlwaysKeepTask { get; set; }
        void Add(string name, params object[] args) => Given.Add(name + string.Concat(args.Select(a => " " + a)));
        public void ClearAll() => Given.Clear();
        public void ClearAllImmediately() => Given.Clear();
        /// <summary>
        /// Does nothing in this stub, so the recorded tasks stay as they are; in the game it clears
        /// the ped's secondary task.
        /// </summary>
        public void ClearSecondary() { }
        public void Wait(int ms) => Add("Wait", ms);
        public void StandStill(int ms) => Add("StandStill", ms);
        public void HandsUp(int ms) => Add("HandsUp", ms);
        public void WanderAround() => Add("WanderAround");
        public void Die() => Add("Die");
        public void TurnTo(Ped target) => Add("TurnTo", target);
        public void TurnTo(Vector3 target) => Add("TurnTo", target);
        /// <summary>
        /// walk is ignored, so walking and running to the same point are logged as the same text;
        /// in the game walk makes the ped walk there.
        /// </summary>
        public void GoTo(Vector3 target, bool walk = false) => Add("GoTo", target);
        public void RunTo(Vector3 target) => Add("RunTo", target);
        public void AimAt(Ped target, int ms) => Add("AimAt", target, ms);
        public void ShootAt(Ped target, ShootMode mode, int ms) => Add("ShootAt", target, mode, ms);
        public void FightAgainst(Ped target) => Add("FightAgainst", target);
        public void FightAgainst(Ped target, int ms) => Add("FightAgainst", target, ms);
        public void FightAgainstHatedTargets(float radius) => Add("FightAgainstHatedTargets", radius);
        public void FleeFromChar(Ped target) => Add("FleeFromChar", target);
        public void FleeFromChar(Ped target, bool onFoot) => Add("FleeFromChar", target);
        public void FleeFromChar(Ped target, bool onFoot, int ms) => Add("FleeFromChar", target, ms);
        public void SwapWeapon(Weapon w) => Add("SwapWeapon", w);
        public void EnterVehicle(Vehicle v, VehicleSeat seat) => Add("EnterVehicle", v, seat);
        public void LeaveVehicle() => Add("LeaveVehicle");
        public void LeaveVehicle(Vehicle v, bool closeDoor) { Add("LeaveVehicle", v); ped?.LeaveVehicle(); }
        public void DriveTo(Vector3 target, float speed, bool obeyTraffic, bool allowOffroad) => Add("DriveTo", target);
        public void DriveTo(Ped target, float speed, bool obeyTraffic, bool allowOffroad) => Add("DriveTo", target);
        public void CruiseWithVehicle(Vehicle v, float speed, bool obeyTraffic) => Add("CruiseWithVehicle", v);
        public void PlayAnimation(AnimationSet set, string name, float speed) => PlayAnimation(set, name, speed, 0);
        public void PlayAnimation(AnimationSet set, string name, float speed, AnimationFlags flags)
        {
            Add("PlayAnimation", set.Name, name);
            ped?.Animation.Play(set, name, speed, flags);
        }
        public void PerformSequence(TaskSequence seq) => seq.Perform(ped);
    }

    public class TaskSequence
    {
        public Tasks AddTask { get; } = new Tasks(null);
        public void Perform(Ped ped) => ped.Task.Given.AddRange(AddTask.Given);
    }
}
