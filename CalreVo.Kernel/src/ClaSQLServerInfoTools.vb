' Reports the installation details of one named SQL Server instance as aligned "label: value"
' lines, built from the local machine registry and the instance's service status.
' Controler_Installation tries the instance-names lookup in Controle_v2 first and falls back to
' scanning "MSSQL." subkeys in Controle_v1. Each lookup reads the native registry path first and
' then the WOW6432NODE path, and reports which one it used. The only shared state is the reference
' instance name, which both lookups read. An empty result means no matching instance was found.
Namespace CalreVo.Kernel
Public Class ClaSQLServerInfoTools

    ''' <summary>
    ''' Compared case-insensitively with names read from the registry, and also used to build the
    ''' Windows service name "MSSQL$" plus this value.
    ''' </summary>
    Shared _SQLServerInstanceRef As String = "SQLExpress_VSW"


    Public Shared Function Controle_v1() As String

        Dim i_ As Integer
        Dim s_NomInstance As String
        Dim s_Prefix As String
        Dim s_SubKey As String
        Dim cla_Reg As ClaRegistryBase
        Dim s_Return As String
        Dim s_SubKey_SQLServer_Instance As String
        Dim s_Keys() As String

        Dim a_ValueNames_To_Read As New ArrayList
        a_ValueNames_To_Read.Add("Edition")
        a_ValueNames_To_Read.Add("Version")
        a_ValueNames_To_Read.Add("PatchLevel")
        a_ValueNames_To_Read.Add("Collation")
        a_ValueNames_To_Read.Add("SqlProgramDir")
        a_ValueNames_To_Read.Add("SQLDataRoot")

        Dim b_Is_Wow6432_Node As Boolean = False

        s_Return = ""
        ' Path SQLServer Instance
        s_SubKey_SQLServer_Instance = "SOFTWARE\Microsoft\Microsoft SQL Server"
        cla_Reg = New ClaRegistryBase

        s_Keys = cla_Reg.GetSubKeys(Microsoft.Win32.Registry.LocalMachine, s_SubKey_SQLServer_Instance)

        ' An upper bound of -1 means no subkeys came back, so the lookup is retried under
        ' WOW6432NODE; the flag is set whether or not that retry finds anything.
        If s_Keys.GetUpperBound(0) = -1 Then
            s_SubKey_SQLServer_Instance = "SOFTWARE\WOW6432NODE\Microsoft\Microsoft SQL Server"
            s_Keys = cla_Reg.GetSubKeys(Microsoft.Win32.Registry.LocalMachine, s_SubKey_SQLServer_Instance)
            b_Is_Wow6432_Node = True
        End If

        If s_Keys.GetUpperBound(0) > -1 Then
            For i_ = 0 To s_Keys.GetUpperBound(0)
                ' Only names longer than six characters are tested, which keeps Substring from
                ' throwing; "MSSQL.1" passes, while "MSSQL." alone is skipped.
                If s_Keys(i_).Length > 6 Then
                    s_Prefix = s_Keys(i_).Substring(0, 6)
                    If s_Prefix = "MSSQL." Then
                        s_SubKey = s_SubKey_SQLServer_Instance & "\" & s_Keys(i_)
                        ' Reads the key's default value (empty value name) and compares it with
                        ' the reference instance name.
                        s_NomInstance = cla_Reg.ReadValue(Microsoft.Win32.Registry.LocalMachine, s_SubKey, "", "")
                        If String.Compare(s_NomInstance, _SQLServerInstanceRef, True) = 0 Then
                            s_Return = "ID Instance"
                            ' PadRight(19) lines up the colons; "ID Instance" is 11 characters, so
                            ' it gets 8 trailing spaces.
                            s_Return = s_Return.PadRight(19, " ") & ": " & s_Keys(i_)
                            s_Return = s_Return & System.Environment.NewLine & "WOW64 Emulator".PadRight(19, " ") & ": " & b_Is_Wow6432_Node.ToString
                            s_SubKey = s_SubKey_SQLServer_Instance & "\" & s_Keys(i_) & "\Setup"
                            Dim s_ValueName As String
                            For Each s_ValueName In a_ValueNames_To_Read
                                s_Return = s_Return & System.Environment.NewLine & s_ValueName.PadRight(19, " ") & ": " & cla_Reg.ReadValue(Microsoft.Win32.Registry.LocalMachine, s_SubKey, s_ValueName, "")
                            Next
                            s_Return = s_Return & System.Environment.NewLine & "Service".PadRight(19, " ") & ": " & SystemTools.GetServiceStatus("MSSQL$" & _SQLServerInstanceRef)
                            ' The first matching key wins, and any later matches are ignored.
                            Exit For
                        End If
                    End If
                End If
            Next
        End If

        Return s_Return

    End Function

    Public Shared Function Controle_v2() As String

        Dim i_ As Integer
        Dim s_SubKey As String
        Dim cla_Reg As ClaRegistryBase
        Dim s_Value As String
        Dim s_Return As String
        Dim s_SubKey_SQLServer_Instance As String
        Dim a_Data(,) As String

        Dim a_ValueNames_To_Read As New ArrayList
        a_ValueNames_To_Read.Add("Version")
        a_ValueNames_To_Read.Add("PatchLevel")
        a_ValueNames_To_Read.Add("Edition")
        a_ValueNames_To_Read.Add("Collation")
        a_ValueNames_To_Read.Add("SqlProgramDir")
        a_ValueNames_To_Read.Add("SQLDataRoot")

        Dim b_Is_Wow6432_Node As Boolean = False

        s_Return = ""

        s_SubKey_SQLServer_Instance = "SOFTWARE\Microsoft\Microsoft SQL Server"
        Dim s_Key_Instance_Name_ECT As String = s_SubKey_SQLServer_Instance & "\Instance Names\SQL"
        cla_Reg = New ClaRegistryBase

        ' Each row is used as a pair: column 0 is matched against the instance name, and column 1
        ' names the subkey whose Setup key holds the details.
        a_Data = cla_Reg.ReadKey(Microsoft.Win32.Registry.LocalMachine, s_Key_Instance_Name_ECT)

        ' Same fallback as in Controle_v1; the flag is reported even when the WOW6432NODE read is
        ' also empty.
        If a_Data.GetUpperBound(0) = -1 Then
            s_SubKey_SQLServer_Instance = "SOFTWARE\WOW6432NODE\Microsoft\Microsoft SQL Server"
            s_Key_Instance_Name_ECT = s_SubKey_SQLServer_Instance & "\Instance Names\SQL"
            a_Data = cla_Reg.ReadKey(Microsoft.Win32.Registry.LocalMachine, s_Key_Instance_Name_ECT)
            b_Is_Wow6432_Node = True
        End If

        If a_Data.GetUpperBound(0) > -1 Then
            For i_ = 0 To a_Data.GetUpperBound(0)
                If String.Compare(a_Data(i_, 0), _SQLServerInstanceRef, True) = 0 Then
                    s_Return = "ID Instance"
                    s_Return = s_Return.PadRight(19, " ") & ": " & a_Data(i_, 1)
                    s_Return = s_Return & System.Environment.NewLine & "WOW64 Emulator".PadRight(19, " ") & ": " & b_Is_Wow6432_Node.ToString
                    s_SubKey = s_SubKey_SQLServer_Instance & "\" & a_Data(i_, 1) & "\Setup"
                    Dim s_ValueName As String
                    For Each s_ValueName In a_ValueNames_To_Read
                        s_Value = cla_Reg.ReadValue(Microsoft.Win32.Registry.LocalMachine, s_SubKey, s_ValueName, "")
                        ' Only Version is translated into a readable release, and every other
                        ' value is shown as read.
                        If s_ValueName = "Version" Then
                            s_Value = Get_Description_From_Version(s_Value)
                        End If
                        s_Return = s_Return & System.Environment.NewLine & s_ValueName.PadRight(19, " ") & ": " & s_Value
                    Next
                    s_Return = s_Return & System.Environment.NewLine & "Service".PadRight(19, " ") & ": " & SystemTools.GetServiceStatus("MSSQL$" & _SQLServerInstanceRef)
                    Exit For
                End If
            Next
        End If

        Return s_Return

    End Function

    ''' <summary>
    ''' Maps the major number before the first dot to a release year and appends the original string
    ''' in parentheses. For example, "10.50.1600.1" gives "2008 R2 (10.50.1600.1)", an unlisted
    ''' major such as "12.0.2000.8" is returned unchanged, and an empty input returns "".
    ''' </summary>
    Public Shared Function Get_Description_From_Version(p_Version As String) As String
        Dim s_Return As String = ""

        If p_Version.Length = 0 Then
            Return ""
        End If

        ' A string with no dot splits into one element, so "9" yields "2005 (9)"; the Length check
        ' guards a_Split(1) in that case.
        Dim a_Split() As String = p_Version.Split(".")
        Dim s_Version As String = a_Split(0)

        Select Case s_Version
            Case "9"
                s_Return = "2005"
            Case "10"
                s_Return = "2008"
                If a_Split.Length > 1 Then
                    If a_Split(1) = "50" Then
                        s_Return = s_Return & " R2"
                    End If
                End If
            Case "11" ''2012
                s_Return = "2012"
            Case Else
                Return p_Version
        End Select

        Return s_Return & " (" & p_Version & ")"

    End Function

    Public Shared Function Controler_Installation() As String

        Dim s_Return As String = ""

        ' The instance-names lookup is tried first and the subkey scan only runs if it found
        ' nothing; if both return empty, the empty string is passed back.
        s_Return = Controle_v2()

        If s_Return.Length > 0 Then
            Return s_Return
        End If

        s_Return = Controle_v1()

        If s_Return.Length > 0 Then
            Return s_Return
        End If

        Return s_Return

    End Function


End Class
End Namespace
