Namespace BRAREREL.Stock
''' <summary>
''' An object that writes itself into a stream and reads itself back in the same order, leaving
''' the stream open for the records that follow.
''' </summary>
Public Interface IStorable
    Sub Load(ByVal s As System.IO.Stream)
    Sub Store(ByVal s As System.IO.Stream)
End Interface
End Namespace
