Option Explicit On 

Imports System.Reflection
Imports System
Imports System.Resources

Module mdlMain
    ''' <summary>
    ''' Looks up key in the SeldaTia.message table, and a missing key returns Nothing.
    ''' </summary>
    Function GetText(ByVal key As String) As String
        Dim rm As New ResourceManager("SeldaTia.message", Assembly.GetExecutingAssembly)
        Return rm.GetString(key)
    End Function

    Function GetIcon(ByVal key As String) As String
        Dim rm As New ResourceManager("SeldaTia.message", Assembly.GetExecutingAssembly)
        Return rm.GetString(key)
    End Function
End Module
