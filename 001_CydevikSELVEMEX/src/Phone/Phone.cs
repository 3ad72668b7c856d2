/*
 * Wraps the native phone functions exported by bbappapi.dll behind a class that owns one phone
 * handle. Open gets the handle from the native open call and stores it in m_nPhoneHandle. Close
 * releases it and resets it to zero, and the finalizer calls Close. Every other public method
 * except IsOpened first checks IsOpened. With no handle it returns false, or 0 for
 * GetServiceProvider, without calling native code; otherwise it forwards the handle and the
 * caller's arguments to the matching private extern and hands back the native result. Text results
 * come back in caller-supplied StringBuilder or char buffers whose sizes travel with them, so the
 * call order is Open, then operations, then Close.
 */
namespace Cydevik.SELVEMEX.Phone
{
    using System.Runtime.InteropServices;
    using System.Text;

    /// <summary>
    /// One instance holds at most one native handle. Calling Open again while a handle is held
    /// returns that handle instead of opening another.
    /// </summary>
    public class Phone
    {
        /// <summary>
        /// Handle returned by the native open call. Zero is the closed marker that IsOpened, Open
        /// and Close all test, so any other value is treated as a live handle.
        /// </summary>
        private uint m_nPhoneHandle;

        /// <summary>
        /// Runs when the object is collected and releases a handle that is still held. The bool
        /// returned by Close is discarded, so a native close that returns 0 here goes unreported.
        /// </summary>
        ~Phone()
        {
            Close();
        }
        /// <summary>
        /// Starts closed. No native call is made until Open succeeds.
        /// </summary>
        public Phone()
        {

            InitThis();
        }


        /// <summary>
        /// Sets the handle to 0, which every wrapper reads as "not opened".
        /// </summary>
        private void InitThis()
        {
            m_nPhoneHandle = 0;
        }

        /// <summary>
        /// Only 0 counts as closed, so a handle whose native close returned 0 still reads as open
        /// here.
        /// </summary>
        public bool IsOpened()
        {
            if (m_nPhoneHandle == 0) return false;
            else return true;
        }

        /// <summary>
        /// Returns the stored handle, or 0 when the native open returned 0. Callers can test the
        /// return value for zero or call IsOpened afterwards.
        /// </summary>
        public uint Open(uint hWndCallback, uint nNotifyEventCode, uint dwAnswerWaitTime, ref uint pdwResult, uint dwReserved)
        {
            // The native open runs only while the field is 0. If a handle is already held, this
            // call's hWndCallback, nNotifyEventCode and dwAnswerWaitTime are ignored and pdwResult
            // keeps the value the caller passed in. If the native call returns 0, the field stays
            // 0 and the object remains closed.
            if (!IsOpened()) m_nPhoneHandle = _BBPhoneOpen(hWndCallback, nNotifyEventCode, dwAnswerWaitTime, ref pdwResult, dwReserved);
            return m_nPhoneHandle;
        }

        /// <summary>
        /// nIndex and nVal are forwarded unchanged. The wrapper checks no range, so any validation
        /// happens in the native function.
        /// </summary>
        public bool SetNotify(uint nIndex, uint nVal)
        {
            // The open check short-circuits before the extern call, so this method never passes a
            // zero handle to native code.
            if (!IsOpened()) return false;
            else if (!_BBPhoneSetNotify(m_nPhoneHandle, nIndex, nVal)) return false;
            else return true;
        }

        /// <summary>
        /// With no MarshalAs attribute, the bool argument is marshaled with the platform-invoke
        /// default for bool, a 4-byte Win32 BOOL.
        /// </summary>
        public bool UILoad(bool bUiLoad)
        {
            if (!IsOpened()) return false;
            else if (!_BBPhoneUILoad(m_nPhoneHandle, bUiLoad)) return false;
            else return true;
        }

        /// <summary>
        /// When the object is closed, pnState is left as the caller set it and false comes back.
        /// Read pnState only after a true return.
        /// </summary>
        public bool GetModemState(ref uint pnState)
        {
            if (!IsOpened()) return false;
            else if (!_BBPhoneGetModemState(m_nPhoneHandle, ref pnState)) return false;
            else return true;
        }

        /// <summary>
        /// The StringBuilder and SYSTEMTIME arguments are passed straight to the native call. The nSize
        /// values are handed over as the buffer sizes that go with them.
        /// </summary>
        public bool ReadVoiceSMS(SYSTEMTIME pstCallTime, StringBuilder lpCallbackNum, uint nSizeNum, StringBuilder lpMsg, uint nSizeMsg, ref uint pnTI)
        {
            // Both buffers and pnTI reach native code only after the handle check passes. A closed
            // object leaves them as they were.
            if (!IsOpened()) return false;
            else if (!_BBPhoneReadVoiceSMS(m_nPhoneHandle, pstCallTime, lpCallbackNum, nSizeNum, lpMsg, nSizeMsg, ref pnTI)) return false;
            else return true;
        }

        /// <summary>
        /// nDestSize is the only bound the native function receives for lpDest, so keep it no
        /// larger than lpDest.Capacity.
        /// </summary>
        public bool GetRfSts(StringBuilder lpDest, uint nDestSize)
        {
            if (!IsOpened()) return false;
            else if (!_BBPhoneGetRfSts(m_nPhoneHandle, lpDest, nDestSize)) return false;
            else return true;
        }

        /// <summary>
        /// pnPrev keeps its incoming value whenever false comes from the closed check.
        /// </summary>
        public bool GetPrev(ref uint pnPrev)
        {
            if (!IsOpened()) return false;
            else if (!_BBPhoneGetPrev(m_nPhoneHandle, ref pnPrev)) return false;
            else return true;
        }

        /// <summary>
        /// lpNumber goes through as a string marshaled with the DllImport default character set.
        /// Null is not checked here.
        /// </summary>
        public bool SendDTMF(string lpNumber)
        {
            if (!IsOpened()) return false;
            else if (!_BBPhoneSendDTMF(m_nPhoneHandle, lpNumber)) return false;
            else return true;
        }

        /// <summary>
        /// Both timing values are forwarded as given. Their units and limits belong to the native
        /// function.
        /// </summary>
        public bool SetDTMFTIME(uint nContinuanceTime, uint nMuteTime)
        {
            if (!IsOpened()) return false;
            else if (!_BBPhoneSetDTMFTIME(m_nPhoneHandle, nContinuanceTime, nMuteTime)) return false;
            else return true;
        }

        /// <summary>
        /// lpTIMT is forwarded with no checking in the wrapper.
        /// </summary>
        public bool SetTIMT(string lpTIMT)
        {
            if (!IsOpened()) return false;
            else if (!_BBPhoneSetTIMT(m_nPhoneHandle, lpTIMT)) return false;
            else return true;
        }

        /// <summary>
        /// No mute state is cached on the managed side. GetMikeMute asks the native side each time,
        /// so it reflects what the native code holds.
        /// </summary>
        public bool SetMikeMute(bool bUse)
        {
            if (!IsOpened()) return false;
            else if (!_BBPhoneSetMikeMute(m_nPhoneHandle, bUse)) return false;
            else return true;
        }

        /// <summary>
        /// ref bool lets the native side write the flag into the caller's variable through the
        /// default 4-byte BOOL marshaling.
        /// </summary>
        public bool GetMikeMute(ref bool pbUse)
        {
            if (!IsOpened()) return false;
            else if (!_BBPhoneGetMikeMute(m_nPhoneHandle, ref pbUse)) return false;
            else return true;
        }

        /// <summary>
        /// The volume is not clamped or checked here. Out-of-range values go to native code
        /// unchanged.
        /// </summary>
        public bool SetVolume(uint nVolume)
        {
            if (!IsOpened()) return false;
            else if (!_BBPhoneSetVolume(m_nPhoneHandle, nVolume)) return false;
            else return true;
        }

        /// <summary>
        /// pnVolume is meaningful only after a true return.
        /// </summary>
        public bool GetVolume(ref uint pnVolume)
        {
            if (!IsOpened()) return false;
            else if (!_BBPhoneGetVolume(m_nPhoneHandle, ref pnVolume)) return false;
            else return true;
        }

        /// <summary>
        /// SMS volume, main volume and ring volume each map to their own entry point, so setting
        /// one does not go through the others.
        /// </summary>
        public bool SetSMSVolume(uint nVolume)
        {
            if (!IsOpened()) return false;
            else if (!_BBPhoneSetSMSVolume(m_nPhoneHandle, nVolume)) return false;
            else return true;
        }

        /// <summary>
        /// Although named nVolume, this is a ref output like pnVolume in GetVolume.
        /// </summary>
        public bool GetSMSVolume(ref uint nVolume)
        {
            if (!IsOpened()) return false;
            else if (!_BBPhoneGetSMSVolume(m_nPhoneHandle, ref nVolume)) return false;
            else return true;
        }

        /// <summary>
        /// Same pattern as SetVolume, bound to the ring-volume entry point.
        /// </summary>
        public bool SetRingVolume(uint nVolume)
        {
            if (!IsOpened()) return false;
            else if (!_BBPhoneSetRingVolume(m_nPhoneHandle, nVolume)) return false;
            else return true;
        }

        public bool GetRingVolume(ref uint nVolume)
        {
            if (!IsOpened()) return false;
            else if (!_BBPhoneGetRingVolume(m_nPhoneHandle, ref nVolume)) return false;
            else return true;
        }

        /// <summary>
        /// Both counts come back from one native call, so the received and unread values are read
        /// in the same call.
        /// </summary>
        public bool GetRcvMsgCount(ref uint RcvCnt, ref uint pnUnreadCnt)
        {
            if (!IsOpened()) return false;
            else if (!_BBPhoneGetRcvMsgCount(m_nPhoneHandle, ref RcvCnt, ref pnUnreadCnt)) return false;
            else return true;
        }

        /// <summary>
        /// Same buffer rule as GetRfSts: nDestSize is the bound handed over with lpDest.
        /// </summary>
        public bool GetCallbackNumber(StringBuilder lpDest, uint nDestSize)
        {
            if (!IsOpened()) return false;
            else if (!_BBPhoneGetCallbackNumber(m_nPhoneHandle, lpDest, nDestSize)) return false;
            else return true;
        }

        /// <summary>
        /// Read lpDest only after a true return. On false, the buffer holds whatever it held before
        /// or whatever the native side left.
        /// </summary>
        public bool GetSender(StringBuilder lpDest, uint nDestSize)
        {
            if (!IsOpened()) return false;
            else if (!_BBPhoneGetSender(m_nPhoneHandle, lpDest, nDestSize)) return false;
            else return true;
        }

        /// <summary>
        /// Two outputs from one native call. Neither is touched when the object is closed.
        /// </summary>
        public bool IsTraffic(ref uint pnRSSIGrade, ref bool pbIsTraffic)
        {
            if (!IsOpened()) return false;
            else if (!_BBPhoneIsTraffic(m_nPhoneHandle, ref pnRSSIGrade, ref pbIsTraffic)) return false;
            else return true;
        }


        /// <summary>
        /// Takes only the handle. The result is the native call's bool, or false when closed.
        /// </summary>
        public bool HangUp()
        {
            if (!IsOpened()) return false;
            else if (!_BBPhoneHangUp(m_nPhoneHandle)) return false;
            else return true;
        }

        /// <summary>
        /// Same single-handle form as HangUp.
        /// </summary>
        public bool PickUp()
        {
            if (!IsOpened()) return false;
            else if (!_BBPhonePickUp(m_nPhoneHandle)) return false;
            else return true;
        }

        /// <summary>
        /// The number string is forwarded unchanged. Formatting and validation are left to native
        /// code.
        /// </summary>
        public bool CallUp(string lpCallNum)
        {
            if (!IsOpened()) return false;
            else if (!_BBPhoneCallUp(m_nPhoneHandle, lpCallNum)) return false;
            else return true;
        }

        /// <summary>
        /// Same argument order as ReadVoiceSMS, minus the trailing pnTI output.
        /// </summary>
        public bool ReadNewSMS(SYSTEMTIME pstCallTime, StringBuilder lpCallbackNum, uint nSizeNum, StringBuilder lpMsg, uint nSizeMsg)
        {
            if (!IsOpened()) return false;
            else if (!_BBPhoneReadNewSMS(m_nPhoneHandle, pstCallTime, lpCallbackNum, nSizeNum, lpMsg, nSizeMsg)) return false;
            else return true;
        }

        /// <summary>
        /// nIndex is forwarded without bounds checking ahead of the time and the two buffer-size
        /// pairs.
        /// </summary>
        public bool ReadOldSMS(uint nIndex, SYSTEMTIME pstCallTime, StringBuilder lpCallbackNum, uint nSizeNum, StringBuilder lpMsg, uint nSizeMsg)
        {
            if (!IsOpened()) return false;
            else if (!_BBPhoneReadOldSMS(m_nPhoneHandle, nIndex, pstCallTime, lpCallbackNum, nSizeNum, lpMsg, nSizeMsg)) return false;
            else return true;
        }

        /// <summary>
        /// The three strings and the priority reach native code in this order. The wrapper adds
        /// nothing.
        /// </summary>
        public bool SendSMS(string lpCallNum, string lpCallbackNum, string lpMsg, uint nPriorityLevel)
        {
            if (!IsOpened()) return false;
            else if (!_BBPhoneSendSMS(m_nPhoneHandle, lpCallNum, lpCallbackNum, lpMsg, nPriorityLevel)) return false;
            else return true;
        }

        /// <summary>
        /// nDestSize bounds lpVersion in the same way as the other text reads.
        /// </summary>
        public bool GetModemVersion(StringBuilder lpVersion, uint nDestSize)
        {
            if (!IsOpened()) return false;
            else if (!_BBPhoneGetModemVersion(m_nPhoneHandle, lpVersion, nDestSize)) return false;
            else return true;
        }

        public bool GetTime(SYSTEMTIME pstTime)
        {
            if (!IsOpened()) return false;
            else if (!_BBPhoneGetTime(m_nPhoneHandle, pstTime)) return false;
            else return true;
        }

        /// <summary>
        /// pnStsReg is meaningful only after a true return.
        /// </summary>
        public bool IsRegistered(ref uint pnStsReg)
        {
            if (!IsOpened()) return false;
            else if (!_BBPhoneIsRegistered(m_nPhoneHandle, ref pnStsReg)) return false;
            else return true;
        }

        /// <summary>
        /// Same buffer rule as the other StringBuilder reads.
        /// </summary>
        public bool GetStateInfo(StringBuilder lpDest, uint nDestSize)
        {
            if (!IsOpened()) return false;
            else if (!_BBPhoneGetStateInfo(m_nPhoneHandle, lpDest, nDestSize)) return false;
            else return true;
        }

        /// <summary>
        /// Set and GetAutoAnswer keep no managed copy. Each call goes to native code.
        /// </summary>
        public bool SetAutoAnswer(bool bOn)
        {
            if (!IsOpened()) return false;
            else if (!_BBPhoneSetAutoAnswer(m_nPhoneHandle, bOn)) return false;
            else return true;
        }

        public bool GetAutoAnswer(ref bool pbOn)
        {
            if (!IsOpened()) return false;
            else if (!_BBPhoneGetAutoAnswer(m_nPhoneHandle, ref pbOn)) return false;
            else return true;
        }

        /// <summary>
        /// nVocoderValue is passed as a raw uint. Accepted values are decided by the native
        /// function.
        /// </summary>
        public bool SetVocoderMode(uint nVocoderValue)
        {
            if (!IsOpened()) return false;
            else if (!_BBPhoneSetVocoderMode(m_nPhoneHandle, nVocoderValue)) return false;
            else return true;
        }

        /// <summary>
        /// Reads back the value that SetVocoderMode controls, straight from native code.
        /// </summary>
        public bool GetVocoderMode(ref uint pnVocoderValue)
        {
            if (!IsOpened()) return false;
            else if (!_BBPhoneGetVocoderMode(m_nPhoneHandle, ref pnVocoderValue)) return false;
            else return true;
        }

        /// <summary>
        /// piRSSIValue is declared uint and filled by native code only when the handle check
        /// passes.
        /// </summary>
        public bool GetRSSI(ref uint piRSSIValue)
        {
            if (!IsOpened()) return false;
            else if (!_BBPhoneGetRSSI(m_nPhoneHandle, ref piRSSIValue)) return false;
            else return true;
        }

        /// <summary>
        /// lpPhoneNumber is forwarded with no checking in the wrapper.
        /// </summary>
        public bool SimpleNaming(string lpPhoneNumber)
        {
            if (!IsOpened()) return false;
            else if (!_BBPhoneSimpleNaming(m_nPhoneHandle, lpPhoneNumber)) return false;
            else return true;
        }

        /// <summary>
        /// Nothing here records whether NamingEnter ran, so NamingExit does not require it. Each
        /// call checks only the handle.
        /// </summary>
        public bool NamingEnter()
        {
            if (!IsOpened()) return false;
            else if (!_BBPhoneNamingEnter(m_nPhoneHandle)) return false;
            else return true;
        }

        /// <summary>
        /// Calls native code whenever a handle is held, regardless of any earlier NamingEnter.
        /// </summary>
        public bool NamingExit()
        {
            if (!IsOpened()) return false;
            else if (!_BBPhoneNamingExit(m_nPhoneHandle)) return false;
            else return true;
        }

        /// <summary>
        /// This is the only read that passes a char array instead of a StringBuilder. The array and
        /// nDestSize go to the native call together, so nDestSize should match the array length.
        /// </summary>
        public bool GetPhoneNumber(char[] lpPhoneNumber, uint nDestSize)
        {
            // The array and nDestSize go to the native call unchanged after the handle check.
            if (!IsOpened()) return false;
            else if (!_BBPhoneGetPhoneNumber(m_nPhoneHandle, lpPhoneNumber, nDestSize)) return false;
            else return true;
        }

        /// <summary>
        /// The four strings are forwarded together in one call. GetIMSI reads them back in the same
        /// order.
        /// </summary>
        public bool SetIMSI(string lpMDN, string lpMSIN, string lpMCC, string lpMNC)
        {
            if (!IsOpened()) return false;
            else if (!_BBPhoneSetIMSI(m_nPhoneHandle, lpMDN, lpMSIN, lpMCC, lpMNC)) return false;
            else return true;
        }

        /// <summary>
        /// Each of the four parts is written into its StringBuilder, at most the size given with it.
        /// </summary>
        public bool GetIMSI(StringBuilder lpMDN, uint nMDNSize, StringBuilder lpMSIN, uint nMSINSize, StringBuilder lpMCC, uint nMCCSize, StringBuilder lpMNC, uint nMNCSize)
        {
            if (!IsOpened()) return false;
            else if (!_BBPhoneGetIMSI(m_nPhoneHandle, lpMDN, nMDNSize, lpMSIN, nMSINSize, lpMCC, nMCCSize, lpMNC, nMNCSize)) return false;
            else return true;
        }

        /// <summary>
        /// nNam is forwarded unchanged as the last argument. The wrapper gives it no range.
        /// </summary>
        public bool SetMDN(string lpMDN, uint nNam)
        {
            if (!IsOpened()) return false;
            else if (!_BBPhoneSetMDN(m_nPhoneHandle, lpMDN, nNam)) return false;

            else return true;
        }

        /// <summary>
        /// Takes the same nNam as SetMDN, so pass the same value to read back what was set.
        /// nSizeOfMDN bounds lpMDN.
        /// </summary>
        public bool GetMDN(StringBuilder lpMDN, uint nSizeOfMDN, uint nNam)
        {
            if (!IsOpened()) return false;
            else if (!_BBPhoneGetMDN(m_nPhoneHandle, lpMDN, nSizeOfMDN, nNam)) return false;
            else return true;
        }

        /// <summary>
        /// Same shape as SetMDN, bound to the MSIN entry point.
        /// </summary>
        public bool SetMSIN(string lpMSIN, uint nNam)
        {
            if (!IsOpened()) return false;
            else if (!_BBPhoneSetMSIN(m_nPhoneHandle, lpMSIN, nNam)) return false;
            else return true;
        }

        /// <summary>
        /// nSizeOfMSIN is the bound handed over for lpMSIN.
        /// </summary>
        public bool GetMSIN(StringBuilder lpMSIN, uint nSizeOfMSIN, uint nNam)
        {
            if (!IsOpened()) return false;
            else if (!_BBPhoneGetMSIN(m_nPhoneHandle, lpMSIN, nSizeOfMSIN, nNam)) return false;
            else return true;
        }

        /// <summary>
        /// Same shape as SetMDN, bound to the MCC entry point.
        /// </summary>
        public bool SetMCC(string lpMCC, uint nNam)
        {
            if (!IsOpened()) return false;
            else if (!_BBPhoneSetMCC(m_nPhoneHandle, lpMCC, nNam)) return false;
            else return true;
        }

        public bool GetMCC(StringBuilder lpMCC, uint nSizeOfMCC, uint nNam)
        {
            if (!IsOpened()) return false;
            else if (!_BBPhoneGetMCC(m_nPhoneHandle, lpMCC, nSizeOfMCC, nNam)) return false;
            else return true;
        }

        /// <summary>
        /// Same shape as SetMDN, bound to the MNC entry point.
        /// </summary>
        public bool SetMNC(string lpMNC, uint nNam)
        {
            if (!IsOpened()) return false;
            else if (!_BBPhoneSetMNC(m_nPhoneHandle, lpMNC, nNam)) return false;
            else return true;
        }

        public bool GetMNC(StringBuilder lpMNC, uint nSizeOfMNC, uint nNam)
        {
            if (!IsOpened()) return false;
            else if (!_BBPhoneGetMNC(m_nPhoneHandle, lpMNC, nSizeOfMNC, nNam)) return false;
            else return true;
        }

        /// <summary>
        /// Takes one number and the handle, like CallUp, but calls a separate entry point.
        /// </summary>
        public bool AnotherCall(string lpCallNum)
        {
            if (!IsOpened()) return false;
            else if (!_BBPhoneAnotherCall(m_nPhoneHandle, lpCallNum)) return false;
            else return true;
        }

        /// <summary>
        /// Same single-number form as AnotherCall, bound to its own entry point.
        /// </summary>
        public bool ConferenceCall(string lpCallNum)
        {
            if (!IsOpened()) return false;
            else if (!_BBPhoneConferenceCall(m_nPhoneHandle, lpCallNum)) return false;
            else return true;
        }

        /// <summary>
        /// nDestSize bounds lpDest, as in the other text reads.
        /// </summary>
        public bool GetNamName(StringBuilder lpDest, uint nDestSize)
        {
            if (!IsOpened()) return false;
            else if (!_BBPhoneGetNamName(m_nPhoneHandle, lpDest, nDestSize)) return false;
            else return true;
        }

        /// <summary>
        /// nNAM is forwarded unchanged. GetNAM reads the value back from native code.
        /// </summary>
        public bool SetNAM(uint nNAM)
        {
            if (!IsOpened()) return false;

            else if (!_BBPhoneSetNAM(m_nPhoneHandle, nNAM)) return false;
            else return true;
        }

        public bool GetNAM(ref uint pnNAM)
        {
            if (!IsOpened()) return false;
            else if (!_BBPhoneGetNAM(m_nPhoneHandle, ref pnNAM)) return false;
            else return true;
        }

        /// <summary>
        /// The nNAM index comes before the string here, matching the native declaration's order.
        /// </summary>
        public bool SetNamInfo(uint nNAM, string lpSrc)
        {
            if (!IsOpened()) return false;
            else if (!_BBPhoneSetNamInfo(m_nPhoneHandle, nNAM, lpSrc)) return false;
            else return true;
        }

        /// <summary>
        /// lpDest is passed to an extern whose parameter is named lpSrc, but it is the output
        /// buffer bounded by nDestSize.
        /// </summary>
        public bool GetNamInfo(uint nNAM, StringBuilder lpDest, uint nDestSize)
        {
            if (!IsOpened()) return false;
            else if (!_BBPhoneGetNamInfo(m_nPhoneHandle, nNAM, lpDest, nDestSize)) return false;
            else return true;
        }

        /// <summary>
        /// Needs only the handle. The result is the native bool, or false when closed.
        /// </summary>
        public bool ModemInitial()
        {
            if (!IsOpened()) return false;
            else if (!_BBPhoneModemInitial(m_nPhoneHandle)) return false;
            else return true;
        }

        /// <summary>
        /// nACCOLC is forwarded without range checks.
        /// </summary>
        public bool SetACCOLC(uint nACCOLC)
        {
            if (!IsOpened()) return false;
            else if (!_BBPhoneSetACCOLC(m_nPhoneHandle, nACCOLC)) return false;
            else return true;
        }

        public bool GetACCOLC(ref uint pnACCOLC)
        {
            if (!IsOpened()) return false;
            else if (!_BBPhoneGetACCOLC(m_nPhoneHandle, ref pnACCOLC)) return false;
            else return true;
        }

        /// <summary>
        /// Set and GetUsePRL share no managed state. The flag lives on the native side.
        /// </summary>
        public bool SetUsePRL(bool bUse)
        {
            if (!IsOpened()) return false;
            else if (!_BBPhoneSetUsePRL(m_nPhoneHandle, bUse)) return false;
            else return true;
        }

        public bool GetUsePRL(ref bool pbUse)
        {
            if (!IsOpened()) return false;
            else if (!_BBPhoneGetUsePRL(m_nPhoneHandle, ref pbUse)) return false;
            else return true;
        }

        /// <summary>
        /// Enables or disables through the native side. ChannelFixSet is a separate call, and this
        /// class does not tie the two together.
        /// </summary>
        public bool SetChannelFixEnable(bool bEnable)
        {
            if (!IsOpened()) return false;
            else if (!_BBPhoneSetChannelFixEnable(m_nPhoneHandle, bEnable)) return false;
            else return true;
        }

        public bool GetChannelFixEnable(ref bool pbEnable)
        {
            if (!IsOpened()) return false;
            else if (!_BBPhoneGetChannelFixEnable(m_nPhoneHandle, ref pbEnable)) return false;
            else return true;
        }

        /// <summary>
        /// nChannel is forwarded unchanged, whatever the enable flag is.
        /// </summary>
        public bool ChannelFixSet(uint nChannel)
        {
            if (!IsOpened()) return false;
            else if (!_BBPhoneChannelFixSet(m_nPhoneHandle, nChannel)) return false;
            else return true;
        }


        /// <summary>
        /// Returns a number instead of a bool.
        /// </summary>
        public uint GetServiceProvider()
        {
            // 0 is returned both when closed and when the native call itself returns 0, so a 0
            // result alone does not tell which happened.
            if (!IsOpened()) return 0;
            else return _BBPhoneGetServiceProvider(m_nPhoneHandle);
        }

        /// <summary>
        /// These callback values are separate from the ones given to Open. The handle check still
        /// applies.
        /// </summary>
        public bool WakeUpMonitoringStart(uint hWndCallback, uint nWakeUpEventCode)
        {
            if (!IsOpened()) return false;
            else if (!_BBPhoneWakeUpMonitoringStart(m_nPhoneHandle, hWndCallback, nWakeUpEventCode)) return false;
            else return true;
        }

        /// <summary>
        /// Start and stop are not tracked here, so Stop reaches native code even if Start never
        /// ran.
        /// </summary>
        public bool WakeUpMonitoringStop()
        {
            if (!IsOpened()) return false;
            else if (!_BBPhoneWakeUpMonitoringStop(m_nPhoneHandle)) return false;
            else return true;
        }

        /// <summary>
        /// The native function takes no handle, yet the wrapper still requires an open phone.
        /// Before Open, this returns false without calling native code.
        /// </summary>
        public bool GetCdmaPrgmMutex(StringBuilder lpMutexName, uint nSize)
        {
            if (!IsOpened()) return false;
            else if (!_BBGetCdmaPrgmMutex(lpMutexName, nSize)) return false;
            else return true;
        }

        /// <summary>
        /// Same closed check as GetCdmaPrgmMutex, although no handle is forwarded.
        /// </summary>
        public bool GetCdmaPrgmPath(StringBuilder lpPrgmPath, uint nSize)
        {
            if (!IsOpened()) return false;
            else if (!_BBGetCdmaPrgmPath(lpPrgmPath, nSize)) return false;
            else return true;
        }

        /// <summary>
        /// lpPrgmPath goes to a function that takes no handle. The open check alone decides whether
        /// it is called.
        /// </summary>
        public bool SetCdmaPrgmPath(string lpPrgmPath)
        {
            if (!IsOpened()) return false;
            else if (!_BBSetCdmaPrgmPath(lpPrgmPath)) return false;
            else return true;
        }

        /// <summary>
        /// nSize travels with an input string. Its relation to the string's length is left to the
        /// caller.
        /// </summary>
        public bool SetCdmaPrgmMutex(string lpMutexName, uint nSize)
        {
            if (!IsOpened()) return false;
            else if (!_BBSetCdmaPrgmMutex(lpMutexName, nSize)) return false;
            else return true;
        }

        /// <summary>
        /// With no handle held, Close returns true without calling native code, so repeated calls
        /// and the finalizer after an explicit Close make no native call.
        /// </summary>
        public bool Close()
        {
            // A 0 from the native close is read as failure: false comes back and the handle stays
            // set.
            if (!IsOpened()) return true;
            else if (_BBPhoneClose(m_nPhoneHandle) == 0) return false;
            else
            {
                // The handle is cleared only after a nonzero native result. A failed close
                // therefore leaves IsOpened true, and a later Close or the finalizer calls the
                // native close again.
                m_nPhoneHandle = 0;
                return true;
            }
        }

        // Exported Functions

        [DllImport("bbappapi.dll", EntryPoint = "BBPhoneOpen")]
        private static extern uint _BBPhoneOpen(uint hWndCallback, uint nNotifyEventCode, uint dwAnswerWaitTime, ref uint pdwResult, uint dwReserved);

        /// <summary>
        /// This is the only import here that takes the handle and returns uint instead of bool.
        /// Close reads 0 as failure and any other value as success.
        /// </summary>
        [DllImport("bbappapi.dll", EntryPoint = "BBPhoneClose")]
        private static extern uint _BBPhoneClose(uint m_nPhoneHandle);

        /// <summary>
        /// Each import binds a private extern to a native entry point by EntryPoint, so the managed
        /// names can carry a leading underscore.
        /// </summary>
        [DllImport("bbappapi.dll", EntryPoint = "BBPhoneSetNotify")]
        private static extern bool _BBPhoneSetNotify(uint m_nPhoneHandle, uint nIndex, uint nVal);

        [DllImport("bbappapi.dll", EntryPoint = "BBPhoneUILoad")]
        private static extern bool _BBPhoneUILoad(uint m_nPhoneHandle, bool bUiLoad);

        [DllImport("bbappapi.dll", EntryPoint = "BBPhoneGetModemState")]
        private static extern bool _BBPhoneGetModemState(uint m_nPhoneHandle, ref uint pnState);

        /// <summary>
        /// SYSTEMTIME is passed without ref, as declared, between the handle and the two
        /// buffer-size pairs.
        /// </summary>
        [DllImport("bbappapi.dll", EntryPoint = "BBPhoneReadVoiceSMS")]
        private static extern bool _BBPhoneReadVoiceSMS(uint m_nPhoneHandle, SYSTEMTIME pstCallTime, StringBuilder lpCallbackNum, uint nSizeNum, StringBuilder lpMsg, uint nSizeMsg, ref uint pnTI);

        [DllImport("bbappapi.dll", EntryPoint = "BBPhoneGetRfSts")]
        private static extern bool _BBPhoneGetRfSts(uint m_nPhoneHandle, StringBuilder lpDest, uint nDestSize);

        [DllImport("bbappapi.dll", EntryPoint = "BBPhoneGetPrev")]
        private static extern bool _BBPhoneGetPrev(uint m_nPhoneHandle, ref uint pnPrev);

        [DllImport("bbappapi.dll", EntryPoint = "BBPhoneSendDTMF")]
        private static extern bool _BBPhoneSendDTMF(uint m_nPhoneHandle, string lpNumber);

        [DllImport("bbappapi.dll", EntryPoint = "BBPhoneSetDTMFTIME")]
        private static extern bool _BBPhoneSetDTMFTIME(uint m_nPhoneHandle, uint nContinuanceTime, uint nMuteTime);

        [DllImport("bbappapi.dll", EntryPoint = "BBPhoneSetTIMT")]
        private static extern bool _BBPhoneSetTIMT(uint m_nPhoneHandle, string lpTIMT);

        [DllImport("bbappapi.dll", EntryPoint = "BBPhoneSetMikeMute")]
        private static extern bool _BBPhoneSetMikeMute(uint m_nPhoneHandle, bool bUse);

        [DllImport("bbappapi.dll", EntryPoint = "BBPhoneGetMikeMute")]
        private static extern bool _BBPhoneGetMikeMute(uint m_nPhoneHandle, ref bool pbUse);

        /// <summary>
        /// Get and Set imports for the three volume kinds are declared in no particular order.
        /// Order of declaration has no effect on binding.
        /// </summary>
        [DllImport("bbappapi.dll", EntryPoint = "BBPhoneSetRingVolume")]
        private static extern bool _BBPhoneSetRingVolume(uint m_nPhoneHandle, uint nVolume);

        [DllImport("bbappapi.dll", EntryPoint = "BBPhoneGetRingVolume")]
        private static extern bool _BBPhoneGetRingVolume(uint m_nPhoneHandle, ref uint nVolume);

        [DllImport("bbappapi.dll", EntryPoint = "BBPhoneGetSMSVolume")]
        private static extern bool _BBPhoneGetSMSVolume(uint m_nPhoneHandle, ref uint nVolume);

        [DllImport("bbappapi.dll", EntryPoint = "BBPhoneSetSMSVolume")]
        private static extern bool _BBPhoneSetSMSVolume(uint m_nPhoneHandle, uint nVolume);

        [DllImport("bbappapi.dll", EntryPoint = "BBPhoneGetVolume")]
        private static extern bool _BBPhoneGetVolume(uint m_nPhoneHandle, ref uint pnVolume);

        [DllImport("bbappapi.dll", EntryPoint = "BBPhoneSetVolume")]
        private static extern bool _BBPhoneSetVolume(uint m_nPhoneHandle, uint nVolume);

        /// <summary>
        /// No CharSet is set, so these string parameters use the DllImport default character set.
        /// </summary>
        [DllImport("bbappapi.dll", EntryPoint = "BBPhoneSendSMS")]
        private static extern bool _BBPhoneSendSMS(uint m_nPhoneHandle, string lpCallNum, string lpCallbackNum, string lpMsg, uint nPriorityLevel);

        /// <summary>
        /// Same parameter layout as the voice read, without the trailing ref output.
        /// </summary>
        [DllImport("bbappapi.dll", EntryPoint = "BBPhoneReadNewSMS")]
        private static extern bool _BBPhoneReadNewSMS(uint m_nPhoneHandle, SYSTEMTIME pstCallTime, StringBuilder lpCallbackNum, uint nSizeNum, StringBuilder lpMsg, uint nSizeMsg);

        /// <summary>
        /// nIndex sits right after the handle, ahead of the time and buffers.
        /// </summary>
        [DllImport("bbappapi.dll", EntryPoint = "BBPhoneReadOldSMS")]
        private static extern bool _BBPhoneReadOldSMS(uint m_nPhoneHandle, uint nIndex, SYSTEMTIME pstCallTime, StringBuilder lpCallbackNum, uint nSizeNum, StringBuilder lpMsg, uint nSizeMsg);

        [DllImport("bbappapi.dll", EntryPoint = "BBPhoneCallUp")]
        private static extern bool _BBPhoneCallUp(uint m_nPhoneHandle, string lpCallNum);

        [DllImport("bbappapi.dll", EntryPoint = "BBPhonePickUp")]
        private static extern bool _BBPhonePickUp(uint m_nPhoneHandle);

        [DllImport("bbappapi.dll", EntryPoint = "BBPhoneHangUp")]
        private static extern bool _BBPhoneHangUp(uint m_nPhoneHandle);

        /// <summary>
        /// Two ref outputs, one uint and one bool, filled in one native call.
        /// </summary>
        [DllImport("bbappapi.dll", EntryPoint = "BBPhoneIsTraffic")]
        private static extern bool _BBPhoneIsTraffic(uint m_nPhoneHandle, ref uint pnRSSIGrade, ref bool pbIsTraffic);

        [DllImport("bbappapi.dll", EntryPoint = "BBPhoneGetSender")]
        private static extern bool _BBPhoneGetSender(uint m_nPhoneHandle, StringBuilder lpDest, uint nDestSize);

        [DllImport("bbappapi.dll", EntryPoint = "BBPhoneGetCallbackNumber")]
        private static extern bool _BBPhoneGetCallbackNumber(uint m_nPhoneHandle, StringBuilder lpDest, uint nDestSize);

        /// <summary>
        /// RcvCnt and pnUnreadCnt are both ref, so native code writes into the caller's variables.
        /// </summary>
        [DllImport("bbappapi.dll", EntryPoint = "BBPhoneGetRcvMsgCount")]
        private static extern bool _BBPhoneGetRcvMsgCount(uint m_nPhoneHandle, ref uint RcvCnt, ref uint pnUnreadCnt);

        [DllImport("bbappapi.dll", EntryPoint = "BBPhoneGetModemVersion")]
        private static extern bool _BBPhoneGetModemVersion(uint m_nPhoneHandle, StringBuilder lpVersion, uint nDestSize);

        /// <summary>
        /// The time argument is passed without ref, as in the SMS reads.
        /// </summary>
        [DllImport("bbappapi.dll", EntryPoint = "BBPhoneGetTime")]
        private static extern bool _BBPhoneGetTime(uint m_nPhoneHandle, SYSTEMTIME pstTime);

        [DllImport("bbappapi.dll", EntryPoint = "BBPhoneIsRegistered")]
        private static extern bool _BBPhoneIsRegistered(uint m_nPhoneHandle, ref uint pnStsReg);

        [DllImport("bbappapi.dll", EntryPoint = "BBPhoneGetStateInfo")]
        private static extern bool _BBPhoneGetStateInfo(uint m_nPhoneHandle, StringBuilder lpDest, uint nDestSize);

        [DllImport("bbappapi.dll", EntryPoint = "BBPhoneSetAutoAnswer")]
        private static extern bool _BBPhoneSetAutoAnswer(uint m_nPhoneHandle, bool bOn);

        [DllImport("bbappapi.dll", EntryPoint = "BBPhoneGetAutoAnswer")]
        private static extern bool _BBPhoneGetAutoAnswer(uint m_nPhoneHandle, ref bool pbOn);

        [DllImport("bbappapi.dll", EntryPoint = "BBPhoneSetVocoderMode")]
        private static extern bool _BBPhoneSetVocoderMode(uint m_nPhoneHandle, uint nVocoderValue);

        [DllImport("bbappapi.dll", EntryPoint = "BBPhoneGetVocoderMode")]
        private static extern bool _BBPhoneGetVocoderMode(uint m_nPhoneHandle, ref uint pnVocoderValue);

        [DllImport("bbappapi.dll", EntryPoint = "BBPhoneGetRSSI")]
        private static extern bool _BBPhoneGetRSSI(uint m_nPhoneHandle, ref uint piRSSIValue);

        [DllImport("bbappapi.dll", EntryPoint = "BBPhoneSimpleNaming")]
        private static extern bool _BBPhoneSimpleNaming(uint m_nPhoneHandle, string lpPhoneNumber);

        [DllImport("bbappapi.dll", EntryPoint = "BBPhoneNamingEnter")]
        private static extern bool _BBPhoneNamingEnter(uint m_nPhoneHandle);

        [DllImport("bbappapi.dll", EntryPoint = "BBPhoneNamingExit")]
        private static extern bool _BBPhoneNamingExit(uint m_nPhoneHandle);

        /// <summary>
        /// char[] is marshaled as an array. The other text arguments in these imports are marshaled
        /// as strings, or as buffers for the StringBuilder outputs.
        /// </summary>
        [DllImport("bbappapi.dll", EntryPoint = "BBPhoneGetPhoneNumber")]
        private static extern bool _BBPhoneGetPhoneNumber(uint m_nPhoneHandle, char[] lpPhoneNumber, uint nDestSize);

        /// <summary>
        /// Four input strings in the order MDN, MSIN, MCC, MNC.
        /// </summary>
        [DllImport("bbappapi.dll", EntryPoint = "BBPhoneSetIMSI")]
        private static extern bool _BBPhoneSetIMSI(uint m_nPhoneHandle, string lpMDN, string lpMSIN, string lpMCC, string lpMNC);

        /// <summary>
        /// All four buffers are passed together, each followed by its size argument.
        /// </summary>
        [DllImport("bbappapi.dll", EntryPoint = "BBPhoneGetIMSI")]
        private static extern bool _BBPhoneGetIMSI(uint m_nPhoneHandle, StringBuilder lpMDN, uint nMDNSize, StringBuilder lpMSIN, uint nMSINSize, StringBuilder lpMCC, uint nMCCSize, StringBuilder lpMNC, uint nMNCSize);

        /// <summary>
        /// The per-field setters and getters below all take nNam as their last argument.
        /// </summary>
        [DllImport("bbappapi.dll", EntryPoint = "BBPhoneSetMDN")]
        private static extern bool _BBPhoneSetMDN(uint m_nPhoneHandle, string lpMDN, uint nNam);

        [DllImport("bbappapi.dll", EntryPoint = "BBPhoneGetMDN")]
        private static extern bool _BBPhoneGetMDN(uint m_nPhoneHandle, StringBuilder lpMDN, uint nSizeOfMDN, uint nNam);

        [DllImport("bbappapi.dll", EntryPoint = "BBPhoneSetMSIN")]
        private static extern bool _BBPhoneSetMSIN(uint m_nPhoneHandle, string lpMSIN, uint nNam);

        [DllImport("bbappapi.dll", EntryPoint = "BBPhoneGetMSIN")]
        private static extern bool _BBPhoneGetMSIN(uint m_nPhoneHandle, StringBuilder lpMSIN, uint nSizeOfMSIN, uint nNam);

        [DllImport("bbappapi.dll", EntryPoint = "BBPhoneSetMCC")]
        private static extern bool _BBPhoneSetMCC(uint m_nPhoneHandle, string lpMCC, uint nNam);

        [DllImport("bbappapi.dll", EntryPoint = "BBPhoneGetMCC")]
        private static extern bool _BBPhoneGetMCC(uint m_nPhoneHandle, StringBuilder lpMCC, uint nSizeOfMCC, uint nNam);

        [DllImport("bbappapi.dll", EntryPoint = "BBPhoneSetMNC")]
        private static extern bool _BBPhoneSetMNC(uint m_nPhoneHandle, string lpMNC, uint nNam);

        [DllImport("bbappapi.dll", EntryPoint = "BBPhoneGetMNC")]
        private static extern bool _BBPhoneGetMNC(uint m_nPhoneHandle, StringBuilder lpMNC, uint nSizeOfMNC, uint nNam);

        [DllImport("bbappapi.dll", EntryPoint = "BBPhoneAnotherCall")]
        private static extern bool _BBPhoneAnotherCall(uint m_nPhoneHandle, string lpCallNum);

        [DllImport("bbappapi.dll", EntryPoint = "BBPhoneConferenceCall")]
        private static extern bool _BBPhoneConferenceCall(uint m_nPhoneHandle, string lpCallNum);

        [DllImport("bbappapi.dll", EntryPoint = "BBPhoneGetNamName")]
        private static extern bool _BBPhoneGetNamName(uint m_nPhoneHandle, StringBuilder lpDest, uint nDestSize);

        /// <summary>
        /// Set and Get for the NAM value use separate entry points.
        /// </summary>
        [DllImport("bbappapi.dll", EntryPoint = "BBPhoneSetNAM")]
        private static extern bool _BBPhoneSetNAM(uint m_nPhoneHandle, uint nNAM);

        [DllImport("bbappapi.dll", EntryPoint = "BBPhoneGetNAM")]
        private static extern bool _BBPhoneGetNAM(uint m_nPhoneHandle, ref uint pnNAM);

        [DllImport("bbappapi.dll", EntryPoint = "BBPhoneSetNamInfo")]
        private static extern bool _BBPhoneSetNamInfo(uint m_nPhoneHandle, uint nNAM, string lpSrc);

        /// <summary>
        /// The StringBuilder parameter is named lpSrc but receives output, bounded by nDestSize.
        /// </summary>
        [DllImport("bbappapi.dll", EntryPoint = "BBPhoneGetNamInfo")]
        private static extern bool _BBPhoneGetNamInfo(uint m_nPhoneHandle, uint nNAM, StringBuilder lpSrc, uint nDestSize);

        [DllImport("bbappapi.dll", EntryPoint = "BBPhoneModemInitial")]
        private static extern bool _BBPhoneModemInitial(uint m_nPhoneHandle);

        [DllImport("bbappapi.dll", EntryPoint = "BBPhoneSetACCOLC")]
        private static extern bool _BBPhoneSetACCOLC(uint m_nPhoneHandle, uint nACCOLC);

        [DllImport("bbappapi.dll", EntryPoint = "BBPhoneGetACCOLC")]
        private static extern bool _BBPhoneGetACCOLC(uint m_nPhoneHandle, ref uint pnACCOLC);

        [DllImport("bbappapi.dll", EntryPoint = "BBPhoneSetUsePRL")]
        private static extern bool _BBPhoneSetUsePRL(uint m_nPhoneHandle, bool bUse);

        [DllImport("bbappapi.dll", EntryPoint = "BBPhoneGetUsePRL")]
        private static extern bool _BBPhoneGetUsePRL(uint m_nPhoneHandle, ref bool pbUse);

        [DllImport("bbappapi.dll", EntryPoint = "BBPhoneSetChannelFixEnable")]
        private static extern bool _BBPhoneSetChannelFixEnable(uint m_nPhoneHandle, bool bEnable);

        [DllImport("bbappapi.dll", EntryPoint = "BBPhoneGetChannelFixEnable")]
        private static extern bool _BBPhoneGetChannelFixEnable(uint m_nPhoneHandle, ref bool pbEnable);

        [DllImport("bbappapi.dll", EntryPoint = "BBPhoneChannelFixSet")]
        private static extern bool _BBPhoneChannelFixSet(uint m_nPhoneHandle, uint nChannel);

        /// <summary>
        /// Returns uint directly. The wrapper turns the closed case into 0.
        /// </summary>
        [DllImport("bbappapi.dll", EntryPoint = "BBPhoneGetServiceProvider")]
        private static extern uint _BBPhoneGetServiceProvider(uint m_nPhoneHandle);

        /// <summary>
        /// Takes the handle plus callback values separate from those given to the native open.
        /// </summary>
        [DllImport("bbappapi.dll", EntryPoint = "BBPhoneWakeUpMonitoringStart")]
        private static extern bool _BBPhoneWakeUpMonitoringStart(uint m_nPhoneHandle, uint hWndCallback, uint nWakeUpEventCode);

        [DllImport("bbappapi.dll", EntryPoint = "BBPhoneWakeUpMonitoringStop")]
        private static extern bool _BBPhoneWakeUpMonitoringStop(uint m_nPhoneHandle);

        /// <summary>
        /// These four imports take no handle argument at all.
        /// </summary>
        [DllImport("bbappapi.dll", EntryPoint = "BBGetCdmaPrgmMutex")]
        private static extern bool _BBGetCdmaPrgmMutex(StringBuilder lpMutexName, uint nSize);

        [DllImport("bbappapi.dll", EntryPoint = "BBGetCdmaPrgmPath")]
        private static extern bool _BBGetCdmaPrgmPath(StringBuilder lpPrgmPath, uint nSize);

        [DllImport("bbappapi.dll", EntryPoint = "BBSetCdmaPrgmPath")]
        private static extern bool _BBSetCdmaPrgmPath(string lpPrgmPath);

        /// <summary>
        /// The setter takes an input string together with a size argument.
        /// </summary>
        [DllImport("bbappapi.dll", EntryPoint = "BBSetCdmaPrgmMutex")]
        private static extern bool _BBSetCdmaPrgmMutex(string lpMutexName, uint nSize);
    }

}
