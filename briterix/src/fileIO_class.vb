Option Strict On
Option Explicit On
Imports System.IO

''' <summary>
''' Reads one file, named by Path and FileName joined as wave_class joins them. Bytes past the end
''' of the file, or of a file that cannot be read, read as zero instead of throwing.
''' </summary>
Public Class fileIO_class

    Private w_path As String
    Private w_filename As String

#Region "Public Properties"
    Public Property Path() As String
        Get
            Return w_path
        End Get
        Set(ByVal value As String)
            w_path = value
        End Set
    End Property
    Public Property FileName() As String
        Get
            Return w_filename
        End Get
        Set(ByVal value As String)
            w_filename = value
        End Set
    End Property
#End Region

#Region "Public Function Area"
    Public Function IsFileExist() As Boolean
        Return File.Exists(w_path & w_filename)
    End Function

    Public Function GetFileSize() As Double
        Return New FileInfo(w_path & w_filename).Length
    End Function

    ''' <summary>
    ''' Free bytes on the drive or mount point that holds the file: the longest root that begins its
    ''' full path.
    ''' </summary>
    Public Function getCurrentDiskFreeSize() As Double
        Dim fullpath As String = IO.Path.GetFullPath(w_path & w_filename)
        Dim disk As DriveInfo = Nothing
        For Each d As DriveInfo In DriveInfo.GetDrives()
            If fullpath.StartsWith(d.Name, StringComparison.OrdinalIgnoreCase) AndAlso (disk Is Nothing OrElse d.Name.Length > disk.Name.Length) Then
                disk = d
            End If
        Next
        Return disk.AvailableFreeSpace
    End Function

    ''' <summary>
    ''' The 4 raw bytes at offset, for the caller to decode as a chunk tag.
    ''' </summary>
    Public Function ReadBinDataAs32tring(ByVal offset As Integer) As Byte()
        Return ReadBinData(offset, 4)
    End Function

    Public Function ReadBinDataAs32(ByVal offset As Integer) As Integer
        Return BitConverter.ToInt32(ReadBinData(offset, 4), 0)
    End Function

    Public Function ReadBinDataAs16(ByVal offset As Integer) As Short
        Return BitConverter.ToInt16(ReadBinData(offset, 2), 0)
    End Function
#End Region

    Private Function ReadBinData(ByVal offset As Integer, ByVal size As Integer) As Byte()
        Dim buf(size - 1) As Byte
        Try
            Using fs As New FileStream(w_path & w_filename, FileMode.Open, FileAccess.Read, FileShare.ReadWrite)
                fs.Seek(offset, SeekOrigin.Begin)
                fs.Read(buf, 0, size)
            End Using
        Catch ex As Exception
            ' A file that cannot be read reads as zeros, like bytes past its end.
        End Try
        Return buf
    End Function

End Class
