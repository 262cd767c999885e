Public Module DataExtensions

    ''' <summary>
    ''' forgivenessPercent is a fraction: a tail up to chunkSize*(1+forgivenessPercent) stays as one
    ''' chunk. For example, with 25 items, size 10 and 0.2, the chunks are 10, 10 and 5; with 12
    ''' items, one chunk of 12.
    ''' </summary>
    Public Function ToChunks(Of T)(ByVal enumerable As IEnumerable(Of T), chunkSize As Integer, Optional forgivenessPercent As Single = 0) As List(Of IEnumerable(Of T))

        Dim start As Integer = 0

        ' Define our IEnumerable, list, 
        Dim inputList As List(Of T) = enumerable.ToList
        Dim outputList As New List(Of IEnumerable(Of T))

        ' Count the items in our input list so we can calculate the number of iterations
        Dim count As Integer = inputList.Count

        ' While there's something to list
        While start < count

            ' Fix the size so we can take chunks
            Dim size As Integer = chunkSize

            ' But make sure we don't try to take more than we have
            If count - start <= (chunkSize * (1 + forgivenessPercent)) Then
                size = count - start
            End If

            ' Do the thing like get the thing and add the thing
            outputList.Add(inputList.GetRange(start, size))

            ' Mark off our spot
            start += size

        End While

        Return outputList

    End Function

End Module
