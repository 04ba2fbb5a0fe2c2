// Stand-in for the etTT37 TAPI line component (etLine, a telephone line device reached through TAPI),
// which no registry serves and which needs a Windows telephony device. It keeps a list of stand-in
// line devices; a test or a try drives a call on a device (IncomingCall, RemoteAnswer, RemoteBusy,
// RemoteHangup) and every active etLine on that device raises the line events the callers handle.
using System;
using System.Collections.Generic;

namespace etTT37
{
    [Flags]
    public enum etLineBearerModes { etBearerVoice = 0x1, etBearerSpeech = 0x2, etBearerData = 0x10 }

    [Flags]
    public enum etLineMediaModes { etMediaModeUnknown = 0x2, etMediaModeInteractiveVoice = 0x4, etMediaModeAutomatedVoice = 0x8, etMediaModeDataModem = 0x10 }

    [Flags]
    public enum LineCallOriginEnum
    {
        LINECALLORIGIN_OUTBOUND = 0x1, LINECALLORIGIN_INTERNAL = 0x2, LINECALLORIGIN_EXTERNAL = 0x4,
        LINECALLORIGIN_UNKNOWN = 0x10, LINECALLORIGIN_UNAVAIL = 0x20, LINECALLORIGIN_CONFERENCE = 0x40, LINECALLORIGIN_INBOUND = 0x80
    }

    public delegate void etLineCallEventHandler(int callHandle);

    /// <summary>A stand-in line device that etLine objects open.</summary>
    public class etLineDevice
    {
        public string Name;
        public int BearerModes = (int)etLineBearerModes.etBearerVoice;
        public int MediaModes = (int)etLineMediaModes.etMediaModeInteractiveVoice;
        internal readonly List<etLine> OpenLines = new List<etLine>();

        public etLineDevice(string name) { Name = name; }

        /// <summary>An outside caller rings this device.</summary>
        public void IncomingCall(string callerIdNumber, string callerIdName = "")
        {
            foreach (var line in OpenLines.ToArray()) line.Offer(callerIdNumber, callerIdName);
        }

        /// <summary>The far end answers the call this device dialled.</summary>
        public void RemoteAnswer() { foreach (var line in OpenLines.ToArray()) line.RemoteAnswered(); }

        /// <summary>The far end is busy.</summary>
        public void RemoteBusy() { foreach (var line in OpenLines.ToArray()) line.RemoteWasBusy(); }

        /// <summary>The far end hangs up (or stops ringing).</summary>
        public void RemoteHangup() { foreach (var line in OpenLines.ToArray()) line.EndCall(); }
    }

    public class etLine
    {
        /// <summary>The line devices this machine offers; one voice line unless a test adds more.</summary>
        public static readonly List<etLineDevice> Devices = new List<etLineDevice> { new etLineDevice("Stand-in TAPI line") };

        private static int nextHandle = 1;
        private int deviceId = -1;
        private bool deviceActive;

        public event etLineCallEventHandler OnOfferingEvent, OnCallerIDEvent, OnConnectedEvent, OnBusyEvent,
            OnRingbackEvent, OnDialtoneEvent, OnDisconnectedEvent, OnIdleEvent;

        public string AboutCompany { get; set; }
        public string AboutLevel { get; set; }
        public string AboutSerialNumber { get; set; }
        public string AboutUser { get; set; }
        public bool Enabled { get; set; }
        public bool PrivilegeMonitor { get; set; }
        public bool PrivilegeOwner { get; set; }
        public string CallCalledIDMaskNumber { get; set; }
        public string CallCallerIDMaskNumber { get; set; }
        public bool CallCallerIDFormatName { get; set; }
        public int ErrorNumber { get; private set; }
        public string ErrorText { get; private set; } = "";

        public int LineHandle { get; private set; }
        public int CallHandle { get; private set; }
        public int CallOrigin { get; private set; }
        public string CallPhoneNumber { get; set; } = "";
        public string CallCallerIDNumber { get; private set; } = "";
        public string CallCallerIDName { get; private set; } = "";
        public bool CallActive { get { return CallHandle != 0; } }

        public int DeviceCount { get { return Devices.Count; } }
        private etLineDevice Device { get { return deviceId >= 0 && deviceId < Devices.Count ? Devices[deviceId] : null; } }
        public string DeviceName { get { return Device == null ? "" : Device.Name; } }
        public int DeviceCapabilitiesBearerModes { get { return Device == null ? 0 : Device.BearerModes; } }
        public int DeviceMediaModesAvailable { get { return Device == null ? 0 : Device.MediaModes; } }

        public int DeviceID
        {
            get { return deviceId; }
            set
            {
                DeviceActive = false;
                deviceId = value;
                SetError(Device == null ? 1 : 0, Device == null ? "Invalid device ID" : "");
            }
        }

        public bool DeviceActive
        {
            get { return deviceActive; }
            set
            {
                if (value == deviceActive) return;
                if (value && (!Enabled || Device == null)) { SetError(2, Enabled ? "Invalid device ID" : "Line object is not enabled"); return; }
                if (value) { Device.OpenLines.Add(this); LineHandle = nextHandle++; }
                else { if (CallActive) EndCall(); Device.OpenLines.Remove(this); LineHandle = 0; }
                deviceActive = value;
                SetError(0, "");
            }
        }

        /// <summary>Has no configuration dialog of its own.</summary>
        public void DeviceConfigure() { }

        /// <summary>Places a call to CallPhoneNumber: dial tone, then ring-back until the far end acts.</summary>
        public bool CallDial()
        {
            if (!deviceActive || CallActive || !PrivilegeOwner || CallPhoneNumber.Length == 0) { SetError(3, "Cannot dial"); return false; }
            CallHandle = nextHandle++;
            CallOrigin = (int)LineCallOriginEnum.LINECALLORIGIN_OUTBOUND;
            Raise(OnDialtoneEvent);
            Raise(OnRingbackEvent);
            return true;
        }

        public void CallAnswer()
        {
            if (CallActive && PrivilegeOwner) Raise(OnConnectedEvent);
        }

        public void CallHangup()
        {
            if (CallActive) EndCall();
        }

        public string StringLINECALLORIGIN(int origin)
        {
            var names = new List<string>();
            foreach (LineCallOriginEnum flag in Enum.GetValues(typeof(LineCallOriginEnum)))
                if ((origin & (int)flag) != 0) names.Add(flag.ToString());
            return string.Join(" | ", names);
        }

        internal void Offer(string number, string name)
        {
            if (CallActive || !(PrivilegeMonitor || PrivilegeOwner)) return;
            CallHandle = nextHandle++;
            CallOrigin = (int)(LineCallOriginEnum.LINECALLORIGIN_INBOUND | LineCallOriginEnum.LINECALLORIGIN_EXTERNAL);
            CallCallerIDNumber = number ?? "";
            CallCallerIDName = name ?? "";
            Raise(OnOfferingEvent);
            Raise(OnCallerIDEvent);
        }

        internal void RemoteAnswered() { Raise(OnConnectedEvent); }

        internal void RemoteWasBusy() { Raise(OnBusyEvent); }

        internal void EndCall()
        {
            Raise(OnDisconnectedEvent);
            Raise(OnIdleEvent);
            CallHandle = 0;
            CallOrigin = 0;
            CallCallerIDNumber = "";
            CallCallerIDName = "";
        }

        internal void Raise(etLineCallEventHandler handler)
        {
            if (CallActive && handler != null) handler(CallHandle);
        }

        private void SetError(int number, string text) { ErrorNumber = number; ErrorText = text; }
    }
}
