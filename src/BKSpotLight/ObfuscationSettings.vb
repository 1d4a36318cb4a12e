' Declares an empty public class that holds no members or logic.
Imports System.Runtime.CompilerServices

Namespace BKSpotLight
Public Class ObfuscationSettings

End Class
End Namespace
