' Wraps numbers and strings as text in small structures nested in Features.FlagSet.Holder, each
' keeping its value in a public Text field. TextValue also carries a TreeView helper. SortTree
' reorders a tree's root nodes in place: it stages clones in a scratch TreeView, then adds them
' back in the order given by a sorted or reversed array of their texts.
Imports System.Windows.Forms

Partial Public Class Features

    Private Partial Structure FlagSet

        Friend Class Holder

            Public Sub New()
            End Sub

            Friend Partial Structure IntText
                Public Text As String
                Public Sub New(ByVal value As Integer)
                    ' Assigning an Integer to a String uses Visual Basic's implicit conversion, so
                    ' 7 is stored as "7".
                    Text = value
                End Sub

                ''' <summary>
                ''' Stores the value as Text and returns a new TextValue built from its string form.
                ''' For example, 12 gives a TextValue with Text "12".
                ''' </summary>
                Public Function FromNumber(ByVal value As Integer) As TextValue
                    Text = value
                    Return New TextValue(Text)
                End Function
            End Structure

            Public Partial Structure TextValue
                Public Text As String
                Public Sub New(ByVal value As String)
                    Text = value
                End Sub

                Public Function FromNumber(ByVal value As Integer) As TextValue
                    Text = CStr(value)
                    Return New TextValue(Text)
                End Function

                Private Sub UpdateText(ByVal value As Integer, ByVal offset As Integer)
                    ' Len of an Integer gives its storage size, 4 bytes, not its digit count. Str
                    ' adds a leading space for non-negative numbers, so offset 1 stores " 5".
                    Text = Str(Len(value) + offset)
                End Sub

                ''' <summary>
                ''' Only root nodes are reordered, and each clone carries its child nodes along. Any
                ''' order other than Ascending reverses the current order without sorting, so roots
                ''' B, A, C become C, A, B. Errors are caught and ignored.
                ''' </summary>
                Public Sub SortTree(ByVal ctree As TreeView, ByVal so As SortOrder)
                    Dim i, j As Integer
                    Dim tmpTree As TreeView
                    Dim nodeTexts() As String
                    Dim ex As Exception
                    Try
                        tmpTree = New TreeView()
                        ' GetNodeCount(False) counts only root nodes, so the array holds one text
                        ' per root; an empty tree gives a zero-length array.
                        ReDim nodeTexts(ctree.GetNodeCount(False) - 1)
                        i = 0
                        j = 0
                        For i = 0 To nodeTexts.Length - 1
                            nodeTexts(i) = ctree.Nodes(i).Text
                            tmpTree.Nodes.Add(ctree.Nodes(i).Clone())
                        Next
                        If so = SortOrder.Ascending Then
                            Array.Sort(nodeTexts)
                        Else
                            Array.Reverse(nodeTexts)
                        End If
                        ' Removing from the last index down keeps the lower indexes valid while
                        ' the collection shrinks.
                        For i = ctree.GetNodeCount(False) - 1 To 0 Step -1
                            ctree.Nodes(i).Remove()
                        Next
                        ' For each sorted text, the first staged clone with that text is moved
                        ' back, so texts B, C, A sorted ascending rebuild the tree as A, B, C.
                        For j = 0 To nodeTexts.Length - 1
                            For i = 0 To tmpTree.GetNodeCount(False) - 1
                                ' Each clone is taken once, so nodes with the same text are not doubled.
                                If nodeTexts(j) = tmpTree.Nodes(i).Text Then
                                    ctree.Nodes.Add(tmpTree.Nodes(i).Clone())
                                    tmpTree.Nodes.RemoveAt(i)
                                    Exit For
                                End If
                            Next
                        Next
                    Catch ex
                    End Try
                End Sub
            End Structure

            Friend Partial Structure StringText
                Public Sub New(ByVal value As String)
                End Sub
            End Structure

            Friend Partial Structure DoubleText
                Public Text As String
                Public Sub New(ByVal value As Double)
                    Text = value
                End Sub
            End Structure

        End Class

    End Structure

End Class
