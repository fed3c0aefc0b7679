' Stand-in for the address-code library SHRJIS_DLL, which can't be had here. SUB_SHRJIS_SHR
' opens (INIT), closes (FIN) or ends (END) the JIS or ZIP address data; here it only records the
' call in io\shrjis.log under the input folder and answers 0 (done).
Imports System.IO

Namespace SHRJIS_DLL

    Public Class SUB_SHRJIS
        Public Shared Function SUB_SHRJIS_SHR(ByVal lpInputDataFolder As String, ByVal lpFunction As String, ByVal lpShuryo As String,
                                              ByVal lpFromToDir As String, ByVal lpGyoSu As String, ByVal lpInputData1 As String,
                                              ByVal lpInputData2 As String, ByVal lpInputData3 As String, ByVal lpInputData4 As String,
                                              ByVal lpInputData5 As String, ByRef lpOutputData1 As String, ByRef lpOutputData2 As String,
                                              ByRef lpOutputData3 As String) As Long
            Dim io As String = Path.Combine(lpInputDataFolder.Replace("\\", "\").TrimEnd("\"c), "io")
            Directory.CreateDirectory(io)
            File.AppendAllText(Path.Combine(io, "shrjis.log"), lpFunction & " " & lpShuryo & Environment.NewLine)
            Return 0
        End Function
    End Class
End Namespace
