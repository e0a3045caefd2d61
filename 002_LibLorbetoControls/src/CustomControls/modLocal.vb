' Keeps one ResourceManager for icon resources; it stays Nothing until assigned.
Imports System.Reflection
Imports System.Resources

Namespace CustomControls
Module modLocal

    Public IconResource As ResourceManager

End Module
End Namespace
