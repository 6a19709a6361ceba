' Declares the managed layouts of the native printer-settings structures so they can be marshalled
' to and from winspool.drv. Sequential layout with ANSI strings places each field in declaration
' order, so the field order and types here fix every native offset. PRINTER_INFO_9 wraps one
' DEVMODE value.
Imports System.Runtime.InteropServices

Namespace RenmeLix.AnalysisUI
''' <summary>
''' The Win32 DEVMODEA structure (wingdi.h) that Win32Printer.SetPrinter hands to winspool.drv.
''' dmSize must hold its marshalled size.
''' </summary>
<StructLayout(LayoutKind.Sequential, CharSet:=CharSet.Ansi)> _
Public Structure DEVMODE
    ''' <summary>
    ''' ByValTStr with SizeConst 32 under the ANSI charset embeds a fixed 32-byte buffer inline, and
    ''' a longer device name is cut to fit.
    ''' </summary>
    <MarshalAs(UnmanagedType.ByValTStr, SizeConst:=32)> Public dmDeviceName As String
    ''' <summary>
    ''' The Short fields from here through dmLogPixels are 16-bit. Changing any field's type or
    ''' order shifts the offset of every later field.
    ''' </summary>
    Public dmSpecVersion As Short
    Public dmDriverVersion As Short
    Public dmSize As Short
    Public dmDriverExtra As Short
    Public dmFields As DEVMODE_FIELDS
    Public dmOrientation As DM_ORIENTATION
    Public dmPaperSize As Short
    Public dmPaperLength As Short
    Public dmPaperWidth As Short
    Public dmScale As Short
    Public dmCopies As Short
    Public dmDefaultSource As Short
    Public dmPrintQuality As Short
    Public dmColor As Short
    Public dmDuplex As Short
    Public dmYResolution As Short
    Public dmTTOption As Short
    Public dmCollate As Short
    <MarshalAs(UnmanagedType.ByValTStr, SizeConst:=32)> Public dmFormName As String
    Public dmLogPixels As Short
    Public dmBitsPerPel As Integer
    Public dmPelsWidth As Integer
    Public dmPelsHeight As Integer
    Public dmDisplayFlags As Integer
    Public dmDisplayFrequency As Integer
    Public dmICMMethod As Integer
    Public dmICMIntent As Integer
    Public dmMediaType As Integer
    Public dmDitherType As Integer
    Public dmReserved1 As Integer
    Public dmReserved2 As Integer
    Public dmPanningWidth As Integer
    Public dmPanningHeight As Integer
End Structure

''' <summary>
''' The Win32 PRINTER_INFO_9 structure (level 9 of SetPrinter): the user's default DEVMODE.
''' </summary>
<StructLayout(LayoutKind.Sequential)> _
Public Class PRINTER_INFO_9
    Public pDevMode As DEVMODE
End Class
End Namespace
