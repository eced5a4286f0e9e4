Namespace Teldelix
''' <summary>
''' A callback that takes one value of type T and returns nothing.
''' </summary>
Public Delegate Sub ParamDelegate(Of T)(ByVal value As T)
End Namespace
