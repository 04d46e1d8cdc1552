''' <summary>
''' Declares a public class with no members, so its instances hold no state.
''' </summary>
Public Class CartModel

End Class
