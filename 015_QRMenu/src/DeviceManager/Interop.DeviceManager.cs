/*
 * Declares the COM interface through which .NET code reads device properties and calls device
 * methods. It holds no logic: the runtime sends each call to the COM object with this GUID.
 * TypeIdentifier marks it as an embedded interop type, matched to other declarations by GUID
 * rather than by assembly. Settings are written through set_ methods taking ref arguments, and
 * warning 1591 is off because members lack XML docs.
 */
#pragma warning disable 1591

namespace DeviceManager
{
    using System;
    using System.Runtime.CompilerServices;
    using System.Runtime.InteropServices;

    /// <summary>
    /// _FPMain Interface
    /// </summary>
    [GuidAttribute("EDA1F123-D7D6-40F2-833C-03CB89A5A4F0")]
    [ComImportAttribute()]
    [TypeIdentifierAttribute()]
    public interface _FPMain
    {
        /// <summary>
        /// The same DispId sits on the property and on its getter, and InternalCall means the body
        /// comes from the COM object rather than from IL.
        /// </summary>
        [DispId(1745027133)]
        string DeviceName
        {
            [DispId(1745027133)]
            [MethodImpl(MethodImplOptions.InternalCall)]
            [return: MarshalAs(UnmanagedType.BStr)]
            get;
        }

        [DispId(1745027118)]
        string Version
        {
            [DispId(1745027118)]
            [MethodImpl(MethodImplOptions.InternalCall)]
            [return: MarshalAs(UnmanagedType.BStr)]
            get;
        }

        [DispId(1745027113)]
        bool IsConnected
        {
            [DispId(1745027113)]
            [MethodImpl(MethodImplOptions.InternalCall)]
            get;
        }
        
        /// <summary>
        /// The returned COM pointer is marshalled as an interface and wrapped for use as
        /// FPResManager.
        /// </summary>
        [DispId(1745027109)]
        FPResManager ResourceManager
        {
            [DispId(1745027109)]
            [MethodImpl(MethodImplOptions.InternalCall)]
            [return: MarshalAs(UnmanagedType.Interface)]
            get;
        }

        /// <summary>
        /// The value passes by reference, so the COM side receives it and may write a value back
        /// into the caller's variable.
        /// </summary>
        [DispId(1745027098)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        void set_ParentAppPath([In, Out, MarshalAs(UnmanagedType.BStr)] ref string ParentAppPath);
        
        [DispId(1745027096)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        void set_PortMonitor([In, Out] ref bool PortMonitor);

        [DispId(1745027094)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        void set_NoErrorsHandling([In, Out] ref bool NoErrorsHandling);

        [DispId(1610809422)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        void NonFiscalReceiptOpen();
        
        /// <summary>
        /// Only FixedVAT, ItemType and Measure are optional; when omitted they default to 0, 0 and
        /// a single space.
        /// </summary>
        [DispId(1610809423)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        void NonFiscalReceiptPrintItem([In, MarshalAs(UnmanagedType.BStr)] string Code, [In, MarshalAs(UnmanagedType.BStr)] string Name, [In] double Price, [In] double Quantity, [In] short TaxGroup, [In] double TaxPercent, [In, MarshalAs(UnmanagedType.BStr)] string Description, [In, Out, Optional, DefaultParameterValue(0d)] ref double FixedVAT, [In, Out, Optional, DefaultParameterValue((short)0)] ref short ItemType, [In, Out, Optional, DefaultParameterValue(" "), MarshalAs(UnmanagedType.BStr)] ref string Measure);
        
        [DispId(1610809426)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        void NonFiscalReceiptPrintText([In, MarshalAs(UnmanagedType.BStr)] string Value);
        
        [DispId(1610809427)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        void NonFiscalReceiptClose();

        /// <summary>
        /// ConfigFile is required, while Key and Country default to an empty string and 0 when left
        /// out.
        /// </summary>
        [DispId(1610809461)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        void LoadSettings([In, Out, MarshalAs(UnmanagedType.BStr)] ref string ConfigFile, [In, Out, Optional, DefaultParameterValue(""), MarshalAs(UnmanagedType.BStr)] ref string Key, [In, Out, Optional, DefaultParameterValue((short)0)] ref short Country);
        
        [DispId(1610809473)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        void TestNonFiscalPrintStandart();
    }
}

#pragma warning restore 1591
