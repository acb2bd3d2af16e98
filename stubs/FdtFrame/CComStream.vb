' Stand-in for the COM stream (IStream) in which an FDT frame keeps a DTM's instance data: a
' .NET stream behind the obsolete UCOMIStream that IPersistStreamInit takes.
#Disable Warning BC40000
Imports System.IO
Imports System.Runtime.InteropServices

Public Class CComStream
    Implements UCOMIStream

    Private m_Stream As Stream

    Public Sub New(ByVal aStream As Stream)
        m_Stream = aStream
    End Sub

    Public Sub Read(ByVal pv() As Byte, ByVal cb As Integer, ByVal pcbRead As IntPtr) Implements UCOMIStream.Read
        ' pcbRead is ignored, so the caller never learns how many bytes were read; IStream.Read
        ' reports that count there when the pointer is not null.
        m_Stream.Read(pv, 0, cb)
    End Sub
    Public Sub Write(ByVal pv() As Byte, ByVal cb As Integer, ByVal pcbWritten As IntPtr) Implements UCOMIStream.Write
        m_Stream.Write(pv, 0, cb)
    End Sub
    Public Sub Seek(ByVal dlibMove As Long, ByVal dwOrigin As Integer, ByVal plibNewPosition As IntPtr) Implements UCOMIStream.Seek
        ' plibNewPosition is ignored, unlike IStream.Seek, which reports the new position there.
        m_Stream.Seek(dlibMove, CType(dwOrigin, SeekOrigin))
    End Sub
    Public Sub SetSize(ByVal libNewSize As Long) Implements UCOMIStream.SetSize
        m_Stream.SetLength(libNewSize)
    End Sub
    Public Sub CopyTo(ByVal pstm As UCOMIStream, ByVal cb As Long, ByVal pcbRead As IntPtr, ByVal pcbWritten As IntPtr) Implements UCOMIStream.CopyTo
        Throw New NotSupportedException()
    End Sub
    Public Sub Commit(ByVal grfCommitFlags As Integer) Implements UCOMIStream.Commit
        m_Stream.Flush()
    End Sub
    Public Sub Revert() Implements UCOMIStream.Revert
        Throw New NotSupportedException()
    End Sub
    Public Sub LockRegion(ByVal libOffset As Long, ByVal cb As Long, ByVal dwLockType As Integer) Implements UCOMIStream.LockRegion
        Throw New NotSupportedException()
    End Sub
    Public Sub UnlockRegion(ByVal libOffset As Long, ByVal cb As Long, ByVal dwLockType As Integer) Implements UCOMIStream.UnlockRegion
        Throw New NotSupportedException()
    End Sub
    Public Sub Stat(ByRef pstatstg As STATSTG, ByVal grfStatFlag As Integer) Implements UCOMIStream.Stat
        pstatstg.cbSize = m_Stream.Length
    End Sub
    Public Sub Clone(ByRef ppstm As UCOMIStream) Implements UCOMIStream.Clone
        Throw New NotSupportedException()
    End Sub
End Class
