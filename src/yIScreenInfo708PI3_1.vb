' Declares a contract with a Boolean Ping and a screen query returning a string.
Imports System
Imports System.Security.Permissions

Imports TalraLix.Svc


Public Interface yIScreenInfo708PI3_1
    Function Ping() As Boolean
    Function GetScreenInfo() As String
End Interface
