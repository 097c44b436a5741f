' Declares an empty public class, compiled with strict and explicit typing.
Option Strict On
Option Explicit On

Imports elvobex.lib
Imports elvobex.lib.appservices

Public Class ElvobexLicense

End Class
