''' <summary>
''' Has no members; inside Landanix, ObservableCollection without a type argument means this type.
''' </summary>
Public Class ObservableCollection
End Class
