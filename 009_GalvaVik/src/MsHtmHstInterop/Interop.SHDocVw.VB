Option Strict Off
Option Explicit On

Imports GalvaVik
Imports System
Imports System.Runtime.InteropServices

Namespace Global.MsHtmHstInterop

    <ComImport(), ComVisible(False), InterfaceType(ComInterfaceType.InterfaceIsIUnknown), Guid("00000118-0000-0000-C000-000000000046")> _
    Friend Interface IOleClientSite
        Sub SaveObject()
        Sub GetMoniker(ByVal dwAssign As UInteger, ByVal dwWhichMoniker As UInteger, ByRef ppmk As Object)
        Sub GetContainer(ByRef ppContainer As Object)
        Sub ShowObject()
        Sub OnShowWindow(ByVal fShow As Boolean)
        Sub RequestNewObjectLayout()
    End Interface

End Namespace
