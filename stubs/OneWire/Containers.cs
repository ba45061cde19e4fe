// Stand-in for the 1-Wire library's device containers (CALRAVEL.OneWire.Container): simulated
// temperature-logger buttons, DS1921 (family 21) and DS1922 (family 41), kept in memory.
// Each button has a real-time clock (milliseconds since 1970, local time), a register page that
// ReadDevice copies into a state buffer and WriteDevice writes back, and a mission that takes one
// temperature sample per sample period of its clock. The temperature is a simulated room
// temperature at the sample's time, rounded to the mission's resolution.
using System;
using System.Diagnostics;
using System.Globalization;

namespace CALRAVEL.OneWire.Container
{
    /// <summary>
    /// Nothing leaves the process: where the library talks to a button through a port adapter, each
    /// object here holds the button's state in fields. ReadDevice hands out a fresh buffer built
    /// from those fields. The Get and Set calls touch only that buffer, and changes reach the
    /// button only through WriteDevice. Mission samples are never stored: counts and logs are
    /// computed from the clock, the mission start and the rate whenever they are asked for.
    /// </summary>
    public abstract class OneWireContainer
    {
        /// <summary>
        /// When the ONEWIRE_TIMESCALE environment variable holds a positive number, every simulated
        /// clock runs that many times faster, and missions advance with it; a real button's clock
        /// runs at real time.
        /// </summary>
        private static readonly double TimeScale = ReadTimeScale();
        internal readonly byte[] Rom;

        private readonly Stopwatch _sw = Stopwatch.StartNew();
        private long _rtcAtRef;
        private double _refElapsedMs;
        private bool _clockRunning = true;

        // Mission
        protected bool MissionRunning;
        protected bool HasMission;
        protected long MissionFirstSample;
        protected long MissionStop = long.MaxValue;
        protected long RateMs = 1;
        protected bool MissionRollover;
        protected double MissionResolution = 0.5;
        protected int MaxSamples;

        protected OneWireContainer(byte[] rom)
        {
            Rom = (byte[])rom.Clone();
            _rtcAtRef = LocalNowMs();
        }

        private static double ReadTimeScale()
        {
            double d;
            string s = Environment.GetEnvironmentVariable("ONEWIRE_TIMESCALE");
            return s != null && double.TryParse(s, NumberStyles.Float, CultureInfo.InvariantCulture, out d) && d > 0 ? d : 1;
        }

        internal bool HasRom(byte[] address)
        {
            if (address == null || address.Length < 8) return false;
            for (int i = 0; i < 8; i++) if (address[i] != Rom[i]) return false;
            return true;
        }

        /// <summary>The PC's local time in milliseconds since 1970.</summary>
        protected static long LocalNowMs() { return (long)(DateTime.Now - new DateTime(1970, 1, 1)).TotalMilliseconds; }

        /// <summary>The button's clock in milliseconds since 1970; it stands still while stopped.</summary>
        protected long Rtc
        {
            get { return _clockRunning ? _rtcAtRef + (long)((_sw.Elapsed.TotalMilliseconds - _refElapsedMs) * TimeScale) : _rtcAtRef; }
            set { _rtcAtRef = value; _refElapsedMs = _sw.Elapsed.TotalMilliseconds; }
        }

        protected bool ClockRunning
        {
            get { return _clockRunning; }
            set
            {
                if (value == _clockRunning) return;
                Rtc = Rtc;
                _clockRunning = value;
            }
        }

        /// <summary>Samples taken since the mission started: up to memory size unless rollover.</summary>
        protected int TotalSamples
        {
            get
            {
                if (!HasMission) return 0;
                long now = Math.Min(Rtc, MissionStop);
                if (now < MissionFirstSample) return 0;
                long n = (now - MissionFirstSample) / RateMs + 1;
                if (!MissionRollover && n > MaxSamples) n = MaxSamples;
                return (int)Math.Min(n, int.MaxValue);
            }
        }

        protected int StoredSamples { get { return Math.Min(TotalSamples, MaxSamples); } }

        protected bool RolloverOccurred { get { return MissionRollover && TotalSamples > MaxSamples; } }

        /// <summary>The samples still in memory, oldest first.</summary>
        protected double[] StoredLog()
        {
            int total = TotalSamples;
            int n = Math.Min(total, MaxSamples);
            var log = new double[n];
            for (int i = 0; i < n; i++) log[i] = SampleValue(total - n + i);
            return log;
        }

        /// <summary>
        /// Each sample is computed from its own time, so the whole log is rebuilt from the mission
        /// settings on every call. The library instead reads the logged bytes from the button's
        /// memory.
        /// </summary>
        private double SampleValue(long index)
        {
            double t = MissionFirstSample + index * RateMs;
            double c = 20 + 6 * Math.Sin(2 * Math.PI * t / 86400000.0) + 1.5 * Math.Sin(2 * Math.PI * t / 2220000.0);
            return Math.Round(c / MissionResolution) * MissionResolution;
        }

        protected void BeginMission(long rateMs, int delayMinutes, bool rollover, double resolution, int maxSamples)
        {
            if (MissionRunning) throw new InvalidOperationException("A mission is in progress");
            if (rateMs <= 0) throw new ArgumentOutOfRangeException("rate");
            if (delayMinutes < 0) throw new ArgumentOutOfRangeException("delay");
            RateMs = rateMs;
            MissionRollover = rollover;
            MissionResolution = resolution;
            MaxSamples = maxSamples;
            MissionFirstSample = Rtc + delayMinutes * 60000L;
            MissionStop = long.MaxValue;
            MissionRunning = true;
            HasMission = true;
        }

        protected void EndMission()
        {
            if (!MissionRunning) return;
            MissionStop = Rtc;
            MissionRunning = false;
        }

        protected void ClearMissionAndLog()
        {
            MissionRunning = false;
            HasMission = false;
            MissionFirstSample = 0;
            MissionStop = long.MaxValue;
        }

        // State buffer fields
        protected static long GetLong(byte[] state, int offset) { return BitConverter.ToInt64(state, offset); }
        protected static void PutLong(byte[] state, int offset, long v) { Array.Copy(BitConverter.GetBytes(v), 0, state, offset, 8); }
        protected static int GetInt(byte[] state, int offset) { return BitConverter.ToInt32(state, offset); }
        protected static void PutInt(byte[] state, int offset, int v) { Array.Copy(BitConverter.GetBytes(v), 0, state, offset, 4); }
        protected static double GetDouble(byte[] state, int offset) { return BitConverter.ToDouble(state, offset); }
        protected static void PutDouble(byte[] state, int offset, double v) { Array.Copy(BitConverter.GetBytes(v), 0, state, offset, 8); }
        protected static bool GetBit(byte[] state, int offset, byte mask) { return (state[offset] & mask) != 0; }
        protected static void PutBit(byte[] state, int offset, byte mask, bool v) { state[offset] = (byte)(v ? state[offset] | mask : state[offset] & ~mask); }
    }

    /// <summary>DS1921 temperature logger: 2048 samples of 0.5 °C, sample rate and start delay in minutes.</summary>
    public class OneWireContainer21 : OneWireContainer
    {
        private const int MEMORY = 2048;
        private const int RTC = 0, FLAGS = 8, DELAY = 9, RATE = 13, HIGH = 17, LOW = 25, STAMP = 33, COUNT = 41, LENGTH = 45;
        private const byte CLOCK_RUN = 1, ROLLOVER = 2, CLOCK_WRITTEN = 4;

        private int _delayMinutes;
        private bool _rolloverEnabled;
        private double _highAlarm = 85;
        private double _lowAlarm = -40;

        internal OneWireContainer21(byte[] rom) : base(rom) { RateMs = 60000; }

        public byte[] ReadDevice()
        {
            var s = new byte[LENGTH];
            PutLong(s, RTC, Rtc);
            PutBit(s, FLAGS, CLOCK_RUN, ClockRunning);
            PutBit(s, FLAGS, ROLLOVER, _rolloverEnabled);
            PutInt(s, DELAY, _delayMinutes);
            PutInt(s, RATE, (int)(RateMs / 60000));
            PutDouble(s, HIGH, _highAlarm);
            PutDouble(s, LOW, _lowAlarm);
            PutLong(s, STAMP, MissionFirstSample);
            PutInt(s, COUNT, TotalSamples);
            return s;
        }

        /// <summary>Writes the register page back; the clock only when SetClock changed it.</summary>
        public void WriteDevice(byte[] state)
        {
            if (GetBit(state, FLAGS, CLOCK_WRITTEN)) Rtc = GetLong(state, RTC);
            ClockRunning = GetBit(state, FLAGS, CLOCK_RUN);
            _rolloverEnabled = GetBit(state, FLAGS, ROLLOVER);
            _delayMinutes = GetInt(state, DELAY);
            _highAlarm = GetDouble(state, HIGH);
            _lowAlarm = GetDouble(state, LOW);
        }

        public long GetClock(byte[] state) { return GetLong(state, RTC); }

        public void SetClock(long time, byte[] state)
        {
            PutLong(state, RTC, time);
            PutBit(state, FLAGS, CLOCK_WRITTEN, true);
        }

        public bool IsClockRunning(byte[] state) { return GetBit(state, FLAGS, CLOCK_RUN); }
        public void SetClockRunEnable(bool runEnable, byte[] state) { PutBit(state, FLAGS, CLOCK_RUN, runEnable); }

        public long GetMissionTimeStamp(byte[] state) { return GetLong(state, STAMP); }
        public bool IsMissionRunning() { return MissionRunning; }
        public int GetMissionSamplesCounter(byte[] state) { return GetInt(state, COUNT); }
        public int GetSampleRate(byte[] state) { return GetInt(state, RATE); }

        public int GetMissionStartDelay(byte[] state) { return GetInt(state, DELAY); }
        public void SetMissionStartDelay(int delay, byte[] state) { PutInt(state, DELAY, delay); }

        public bool IsMissionRolloverEnabled() { return _rolloverEnabled; }
        public void SetMissionRolloverEnabled(bool enable, byte[] state) { PutBit(state, FLAGS, ROLLOVER, enable); }

        /// <summary>alarmType 1 is the high alarm, 0 the low one.</summary>
        public double GetTemperatureAlarm(int alarmType, byte[] state) { return GetDouble(state, alarmType == 1 ? HIGH : LOW); }

        public void SetTemperatureAlarm(int alarmType, double alarmValue, byte[] state)
        {
            PutDouble(state, alarmType == 1 ? HIGH : LOW, Math.Round(alarmValue * 2) / 2);
        }

        /// <summary>Starts sampling every sampleRate minutes, after the start delay written to the device.</summary>
        public void EnableMission(int sampleRate)
        {
            BeginMission(sampleRate * 60000L, _delayMinutes, _rolloverEnabled, 0.5, MEMORY);
        }

        public void DisableMission() { EndMission(); }

        /// <summary>Ends any mission and erases the log and the samples counter.</summary>
        public void ClearMemory() { ClearMissionAndLog(); }

        /// <summary>
        /// The state argument is ignored: the log comes from the simulated mission, whereas the
        /// library reads the log pages from the device.
        /// </summary>
        public double[] GetTemperatureLogDouble(byte[] state) { return StoredLog(); }
    }

    /// <summary>DS1922 temperature logger: 8192 samples at 0.5 °C or 4096 at 0.0625 °C, rate in seconds,
    /// start delay in minutes, battery flag in the general status register (0x214, bit 0x80).</summary>
    public class OneWireContainer41 : OneWireContainer
    {
        private const int PAGE = 0x200;
        private const int RTC = 0x00, FLAGS = 0x08, DELAY = 0x09, STATUS = 0x14, HIGH = 0x18, LOW = 0x20, LENGTH = 0x40;
        private const byte CLOCK_RUN = 1, ROLLOVER = 2, CLOCK_WRITTEN = 4;
        private const byte STATUS_MISSION = 0x02, STATUS_BATTERY = 0x80;

        private readonly bool _batteryFlag;
        private int _delayMinutes;
        private bool _rolloverEnabled;
        private double _highAlarm = 85;
        private double _lowAlarm = -40;
        private double _nextResolution = 0.5;
        private bool _useCalibration;
        private MissionResults _results;

        private class MissionResults
        {
            internal long TimeStamp;
            internal int Count;
            internal int RateSecs;
            internal double Resolution;
            internal bool RolloverOccurred;
            internal double[] Samples;
        }

        internal OneWireContainer41(byte[] rom, bool batteryFlag) : base(rom) { _batteryFlag = batteryFlag; RateMs = 1000; }

        public byte[] ReadDevice()
        {
            var s = new byte[LENGTH];
            PutLong(s, RTC, Rtc);
            PutBit(s, FLAGS, CLOCK_RUN, ClockRunning);
            PutBit(s, FLAGS, ROLLOVER, _rolloverEnabled);
            PutInt(s, DELAY, _delayMinutes);
            PutBit(s, STATUS, STATUS_MISSION, MissionRunning);
            PutBit(s, STATUS, STATUS_BATTERY, _batteryFlag);
            PutDouble(s, HIGH, _highAlarm);
            PutDouble(s, LOW, _lowAlarm);
            return s;
        }

        /// <summary>Writes the register page back; the clock only when it was changed in the buffer.</summary>
        public void WriteDevice(byte[] state)
        {
            if (GetBit(state, FLAGS, CLOCK_WRITTEN)) Rtc = GetLong(state, RTC);
            ClockRunning = GetBit(state, FLAGS, CLOCK_RUN);
            _rolloverEnabled = GetBit(state, FLAGS, ROLLOVER);
            _delayMinutes = GetInt(state, DELAY);
            _highAlarm = GetDouble(state, HIGH);
            _lowAlarm = GetDouble(state, LOW);
        }

        /// <summary>
        /// The flag is kept, but nothing reads it, so samples get no calibration correction. The
        /// library's DS1922 container applies the device's calibration registers when this is set.
        /// </summary>
        public void SetTemperatureCalibrationRegisterUsage(bool use) { _useCalibration = use; }

        public long GetClock(byte[] state) { return GetLong(state, RTC); }
        public bool IsClockRunning(byte[] state) { return GetBit(state, FLAGS, CLOCK_RUN); }
        public void SetClockRunEnable(bool runEnable, byte[] state) { PutBit(state, FLAGS, CLOCK_RUN, runEnable); }

        public int GetADDeviceBitCount() { return 11; }
        public double GetADReferenceVoltage() { return 5.0; }
        public bool HasHumidityAlarms() { return false; }
        public double GetMaxTemperature() { return 85; }
        public double GetMinTemperature() { return -40; }
        public double[] GetTemperatureResolutions() { return new[] { 0.5, 0.0625 }; }

        /// <summary>Reads the mission's results from the button; the GetMission* calls answer from them.</summary>
        public void LoadMissionResults()
        {
            _results = new MissionResults
            {
                TimeStamp = MissionFirstSample,
                Count = StoredSamples,
                RateSecs = (int)(RateMs / 1000),
                Resolution = MissionResolution,
                RolloverOccurred = RolloverOccurred,
                Samples = StoredLog()
            };
        }

        private MissionResults Results
        {
            get
            {
                if (_results == null) throw new InvalidOperationException("Mission results are not loaded");
                return _results;
            }
        }

        /// <summary>
        /// The channel argument is ignored by every one of these calls, and any channel answers
        /// with the temperature results. The library keeps a separate data channel beside
        /// temperature channel 0.
        /// </summary>
        public long GetMissionTimeStamp(int channel) { return Results.TimeStamp; }
        public bool HasMissionRolloverOccurred() { return Results.RolloverOccurred; }
        public bool IsMissionRunning() { return MissionRunning; }
        public double GetMissionResolution(int channel) { return Results.Resolution; }
        public int GetMissionSampleCount(int channel) { return Results.Count; }
        public int GetMissionSampleRate(int channel) { return Results.RateSecs; }
        public double GetMissionSample(int channel, int sampleNum) { return Results.Samples[sampleNum]; }

        /// <summary>The resolution of the next mission: 0.5 or 0.0625 °C.</summary>
        public void SetMissionResolution(int channel, double resolution)
        {
            if (resolution != 0.5 && resolution != 0.0625) throw new ArgumentOutOfRangeException("resolution");
            _nextResolution = resolution;
        }

        public int GetMissionDelay(byte[] state) { return GetInt(state, DELAY); }
        public bool GetMissionEnableRollover(byte[] state) { return GetBit(state, FLAGS, ROLLOVER); }

        /// <summary>alarmType 1 is the high alarm, 0 the low one.</summary>
        public double GetTemperatureAlarm(int alarmType, byte[] state) { return GetDouble(state, alarmType == 1 ? HIGH : LOW); }

        public void SetTemperatureAlarm(int alarmType, double alarmValue, byte[] state)
        {
            PutDouble(state, alarmType == 1 ? HIGH : LOW, alarmValue);
        }

        /// <summary>One bit of the register page: register is the address (0x200..0x23F).</summary>
        public bool GetFlag(int register, byte bitMask, byte[] state) { return GetBit(state, register - PAGE, bitMask); }

        /// <summary>Clears the old mission and starts a new one; channel 0 (temperature) logs when enabled.</summary>
        public void StartNewMission(int sampleRate, int missionStartDelay, bool rolloverEnabled, bool syncClock, bool[] channelEnabled)
        {
            if (MissionRunning) throw new InvalidOperationException("A mission is in progress");
            if (syncClock) Rtc = LocalNowMs();
            ClearMissionAndLog();
            _results = null;
            _delayMinutes = missionStartDelay;
            _rolloverEnabled = rolloverEnabled;
            int memory = channelEnabled != null && channelEnabled.Length > 0 && channelEnabled[0] ? (_nextResolution == 0.5 ? 8192 : 4096) : 0;
            BeginMission(sampleRate * 1000L, missionStartDelay, rolloverEnabled, _nextResolution, memory);
        }

        public void StopMission() { EndMission(); }

        public void ClearMissionResults()
        {
            ClearMissionAndLog();
            _results = null;
        }

        public void ClearMemory() { ClearMissionResults(); }
    }
}
