/*
 * Declares the dispatch-only COM event interface whose methods an event source calls to raise its
 * events. Because it is InterfaceIsIDispatch, each call arrives through IDispatch::Invoke and is
 * matched by the number in DispId, not by the method name or its position, so those numbers must
 * match what the source fires. Every method takes a byte gun first; the later methods add call
 * identifiers, extension and telephone strings, a path or a level.
 */
using System;
using System.Runtime.InteropServices;

namespace TALRETRA
{
    /// <summary>
    /// The GUID is the identity COM uses for this event interface; changing it makes this a
    /// different interface from the one the event source declares.
    /// </summary>
    [InterfaceTypeAttribute(ComInterfaceType.InterfaceIsIDispatch), GuidAttribute("60CB1E50-EF6D-4C4F-A36A-0860E1352059")]
    public interface ITALRETRAXEvents
    {
        #region Event Definitions

        /// <summary>
        /// Negative DispIds lie in the range COM reserves for standard dispatch IDs; these handlers
        /// receive the form and DLL handles as plain IntPtr values.
        /// </summary>
        [DispId(-606)]
        void OnActivate(byte gun, IntPtr FormHandle, IntPtr DLLHandle);

        [DispId(-600)]
        void OnClick(byte gun);

        [DispId(-605)]
        void OnCreate(byte gun, IntPtr FormHandle, IntPtr DLLHandle);

        [DispId(-601)]
        void OnDblClick(byte gun);

        [DispId(-607)]
        void OnDestroy(byte gun, IntPtr FormHandle, IntPtr DLLHandle);

        [DispId(-608)]
        void OnDeactivate(byte gun, IntPtr FormHandle, IntPtr DLLHandle);

        [DispId(-603)]
        void OnKeyPress(byte gun, EventArgs key);

        [DispId(-611)]
        void OnPaint(byte gun);

        /// <summary>
        /// Positive DispIds are the source's own events and are not contiguous, jumping from 13 to
        /// 33 and from 43 to 50, so each one must be kept as it is.
        /// </summary>
        [DispId(1)]
        void OnConnect(byte gun);

        [DispId(2)]
        void OnDisConnect(byte gun);

        [DispId(3)]
        void OnFilePlayEnd(byte gun);

        [DispId(4)]
        void OnPlayClick(byte gun);

        [DispId(5)]
        void OnCallIn(byte gun);

        [DispId(6)]
        void OnCallOut(byte gun);

        [DispId(7)]
        void OnHookOff(byte gun);

        [DispId(8)]
        void OnHookOn(byte gun);

        [DispId(9)]
        void OnRing(byte gun);

        [DispId(10)]
        void OnRecFile(byte gun);

        [DispId(11)]
        void OnNoAnswer(byte gun);

        [DispId(12)]
        void OnLeaveMessage(byte gun);

        [DispId(13)]
        void OnFaxFinished(byte gun);

        [DispId(33)]
        void OnFlashTransOut(byte gun);

        /// <summary>
        /// From DispId 34 on, the events carry call identifiers and strings; string arguments
        /// arrive as BSTRs marshalled to .NET strings.
        /// </summary>
        [DispId(34)]
        void OnCallIn1(byte gun, int nOrgCallId, int nCallId, string nExtensionNo, string szTel);

        [DispId(35)]
        void OnCallOut1(byte gun, int nOrgCallId, int nCallId, string nExtensionNo, string szTel);

        [DispId(36)]
        void OnHookOff1(byte gun, int nOrgCallId, int nCallId, string nExtensionNo);

        [DispId(37)]
        void OnHookOn1(byte gun, int nOrgCallId, int nCallId, string nExtensionNo);

        [DispId(38)]
        void OnRing1(byte gun, int nOrgCallId, int nCallId, string nExtensionNo);

        [DispId(39)]
        void OnRecFile1(byte gun, int nOrgCallId, int nCallId, string szFilePath);

        [DispId(40)]
        void OnNoAnswer1(byte gun, int nOrgCallId, int nCallId, string nExtensionNo);

        [DispId(41)]
        void OnLeaveMessage1(byte gun, int nOrgCallId, int nCallId, string nExtensionNo);

        [DispId(42)]
        void OnFaxFinished1(byte gun, int nOrgCallId, int nCallId, string nExtensionNo);

        [DispId(43)]
        void OnFlashTransOut1(byte gun, int nOrgCallId, int nExtensionNo);

        [DispId(50)]
        void OnRealTimeInf(byte gun, int nLevel);

        [DispId(51)]
        void OnCallOut2(byte gun, int nOrgCallId, int nCallId, string nExtensionNo, string szTel);

        [DispId(52)]
        void OnCTITerResult(byte gun, int nOrgCallId, int nCallId, string nExtensionNo, string szRegisterFlag, string szRecFileFolder);
        #endregion
    }
}
