' Declares a public class with no members.
Option Explicit On

Public Class iServer

End Class
