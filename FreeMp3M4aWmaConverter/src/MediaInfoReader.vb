' Wraps the native MediaInfo library so managed code can read a media file's technical details
' through one native object per reader. The constructor creates the native object and keeps its
' pointer in Handle, and every other method passes that pointer to a matching Declare entry. A
' caller constructs the reader, calls Open with a path, queries through Inform, GetItem, GetValue
' or GetCount, then calls Close; the finalizer deletes the native object. Pointer-sized numeric
' results are narrowed to Integer, and string results are copied from native UTF-16 text.
Imports System.Runtime.InteropServices

Public NotInheritable Class MediaInfoReader
    Private Declare Unicode Function MediaInfo_New Lib "MediaInfo.DLL" Alias "MediaInfo_New" () As IntPtr

    Private Declare Unicode Sub MediaInfo_Delete Lib "MediaInfo.DLL" Alias "MediaInfo_Delete" (ByVal MediaInfo_Handle As IntPtr)

    ''' <summary>
    ''' VBByRefStr passes the string by reference as a writable buffer; Declare Unicode makes that
    ''' buffer UTF-16, which matches what PtrToStringUni reads back.
    ''' </summary>
    Private Declare Unicode Function MediaInfo_Open Lib "MediaInfo.DLL" Alias "MediaInfo_Open" (ByVal MediaInfo_Handle As IntPtr, <MarshalAs(UnmanagedType.VBByRefStr)> ByRef File As String) As UIntPtr

    Private Declare Unicode Sub MediaInfo_Close Lib "MediaInfo.DLL" Alias "MediaInfo_Close" (ByVal MediaInfo_Handle As IntPtr)

    Private Declare Unicode Function MediaInfo_Inform Lib "MediaInfo.DLL" Alias "MediaInfo_Inform" (ByVal MediaInfo_Handle As IntPtr, ByVal Reserved As UIntPtr) As IntPtr

    Private Declare Unicode Function MediaInfo_GetI Lib "MediaInfo.DLL" Alias "MediaInfo_GetI" (ByVal MediaInfo_Handle As IntPtr, ByVal StreamKind As UIntPtr, ByVal StreamNumber As UIntPtr, ByVal Parameter As UIntPtr, ByVal KindOfInfo As UIntPtr) As IntPtr

    Private Declare Unicode Function MediaInfo_Get Lib "MediaInfo.DLL" Alias "MediaInfo_Get" (ByVal MediaInfo_Handle As IntPtr, ByVal StreamKind As UIntPtr, ByVal StreamNumber As UIntPtr, <MarshalAs(UnmanagedType.VBByRefStr)> ByRef Parameter As String, ByVal KindOfInfo As UIntPtr, ByVal KindOfSearch As UIntPtr) As IntPtr

    Private Declare Unicode Function MediaInfo_Option Lib "MediaInfo.DLL" Alias "MediaInfo_Option" (ByVal MediaInfo_Handle As IntPtr, <MarshalAs(UnmanagedType.VBByRefStr)> ByRef Option_ As String, <MarshalAs(UnmanagedType.VBByRefStr)> ByRef Value As String) As IntPtr

    Private Declare Unicode Function MediaInfo_State_Get Lib "MediaInfo.DLL" Alias "MediaInfo_State_Get" (ByVal MediaInfo_Handle As IntPtr) As UIntPtr

    ''' <summary>
    ''' StreamNumber is a signed IntPtr here, unlike the UIntPtr stream numbers elsewhere, so
    ''' GetCount can pass -1.
    ''' </summary>
    Private Declare Unicode Function MediaInfo_Count_Get Lib "MediaInfo.DLL" Alias "MediaInfo_Count_Get" (ByVal MediaInfo_Handle As IntPtr, ByVal StreamKind As UIntPtr, ByVal StreamNumber As IntPtr) As UIntPtr

    Public Sub New()
        Me.Handle = MediaInfo_New()
    End Sub

    ''' <summary>
    ''' Frees the native object once the reader is collected; a constructor that failed left no
    ''' handle to free.
    ''' </summary>
    Protected Overrides Sub Finalize()
        If Me.Handle <> IntPtr.Zero Then MediaInfo_Delete(Me.Handle)
        MyBase.Finalize()
    End Sub

    Public Function Open(ByVal FileName As String) As Integer
        ' The native result goes through UInteger to reach Integer, so the caller sees the
        ' library's open count, where 0 means the file was not opened.
        Return CInt(CUInt(MediaInfo_Open(Me.Handle, FileName)))
    End Function

    Public Sub Close()
        MediaInfo_Close(Me.Handle)
    End Sub

    Public Function Inform() As String
        ' The Reserved argument is always 0. PtrToStringUni copies the returned native text into a
        ' managed string before the method returns.
        Return Marshal.PtrToStringUni(MediaInfo_Inform(Me.Handle, CType(0UL, UIntPtr)))
    End Function

    Public Function GetItem(ByVal StreamKind As StreamKind, ByVal StreamNumber As Integer, ByVal Parameter As Integer, ByVal KindOfInfo As InfoKind) As String
        ' Selects the parameter by its numeric position within the stream, where GetValue selects
        ' it by name.
        Return Marshal.PtrToStringUni(MediaInfo_GetI(Me.Handle, CType(CUInt(StreamKind), UIntPtr), CType(CULng(StreamNumber), UIntPtr), CType(CULng(Parameter), UIntPtr), CType(CUInt(KindOfInfo), UIntPtr)))
    End Function

    Public Function GetValue(ByVal StreamKind As StreamKind, ByVal StreamNumber As Integer, ByVal Parameter As String, ByVal KindOfInfo As InfoKind, ByVal KindOfSearch As InfoKind) As String
        ' Both the info kind and the search kind are typed as InfoKind and passed as unsigned
        ' numbers.
        Return Marshal.PtrToStringUni(MediaInfo_Get(Me.Handle, CType(CUInt(StreamKind), UIntPtr), CType(CULng(StreamNumber), UIntPtr), Parameter, CType(CUInt(KindOfInfo), UIntPtr), CType(CUInt(KindOfSearch), UIntPtr)))
    End Function

    Public Function SetOption(ByVal Option_ As String, ByVal Value As String) As String
        ' Configures the same native object that later Open and query calls use, and returns the
        ' library's text reply.
        Return Marshal.PtrToStringUni(MediaInfo_Option(Me.Handle, Option_, Value))
    End Function

    Public Function GetState() As Integer
        Return CInt(CUInt(MediaInfo_State_Get(Me.Handle)))
    End Function

    Public Function GetCount(ByVal StreamKind As StreamKind, ByVal StreamNumber As UInteger) As Integer
        ' UInteger.MaxValue serves as a marker that must become -1 for the native call.
        ' CLng(UInteger.MaxValue) would give 4294967295, not -1, so this branch builds -1
        ' directly.
        If StreamNumber = UInteger.MaxValue Then
            Return CInt(CUInt(MediaInfo_Count_Get(Me.Handle, CType(CUInt(StreamKind), UIntPtr), CType(-1L, IntPtr))))
        End If
        ' Other stream numbers widen unchanged, so stream 2 reaches the library as 2.
        Return CInt(CUInt(MediaInfo_Count_Get(Me.Handle, CType(CUInt(StreamKind), UIntPtr), CType(CLng(StreamNumber), IntPtr))))
    End Function

    ''' <summary>
    ''' Set once by New, read by every wrapper, and checked against zero only in Finalize.
    ''' </summary>
    Private Handle As IntPtr
End Class
