Imports System.Reflection

''' <summary>
''' テストの共通処理: 保護メンバーの呼び出しとコントロールの描画。
''' </summary>
Friend Module TestSupport

    ''' <summary>
    ''' 名前と引数の数が合う Protected/Private のメソッドを呼び出します（target が Type なら Shared）。
    ''' </summary>
    Public Function CallProtected(ByVal target As Object, ByVal strName As String, ByVal ParamArray args() As Object) As Object
        ' When target is a Type, the method is looked up on that type and called as Shared with no
        ' instance.
        Dim myType As Type = If(TypeOf target Is Type, CType(target, Type), target.GetType())
        Dim flags As BindingFlags = BindingFlags.Public Or BindingFlags.NonPublic Or BindingFlags.Instance Or BindingFlags.Static
        Do
            ' DeclaredOnly is used at each level of the BaseType walk, because Private methods of
            ' a base class are only listed by that class itself.
            For Each method As MethodInfo In myType.GetMethods(flags Or BindingFlags.DeclaredOnly)
                ' The first method whose name and parameter count match wins, starting at the most
                ' derived type; overloads with the same parameter count cannot be told apart.
                If method.Name = strName AndAlso method.GetParameters().Length = args.Length Then
                    Try
                        ' Invoke copies ByRef results back into args, which is how CustomDraw's
                        ' Message result is read back afterwards.
                        Return method.Invoke(If(TypeOf target Is Type, Nothing, target), args)
                    Catch ex As TargetInvocationException
                        ' Rethrows the method's own exception, so Assert.Throws sees it and not
                        ' the reflection wrapper.
                        Throw ex.InnerException
                    End Try
                End If
            Next
            myType = myType.BaseType
        Loop Until myType Is Nothing
        ' Reached only when no type in the chain has a matching method.
        Throw New MissingMethodException(strName)
    End Function

    ''' <summary>
    ''' フィールド（WithEvents ならそのプロパティ）の値を読みます（基底クラスの Private も含む）。
    ''' </summary>
    Public Function GetField(ByVal target As Object, ByVal strName As String) As Object
        ' The same walk as in CallProtected, so Private fields of base classes are found too.
        Dim flags As BindingFlags = BindingFlags.Public Or BindingFlags.NonPublic Or BindingFlags.Instance Or BindingFlags.DeclaredOnly
        Dim myType As Type = target.GetType()
        Do
            Dim field As FieldInfo = myType.GetField(strName, flags)
            If Not field Is Nothing Then Return field.GetValue(target)
            ' A WithEvents member is found through its property of the same name when no field
            ' with that name exists.
            Dim prop As PropertyInfo = myType.GetProperty(strName, flags)
            If Not prop Is Nothing Then Return prop.GetValue(target, Nothing)
            myType = myType.BaseType
        Loop Until myType Is Nothing
        Throw New MissingFieldException(strName)
    End Function

    ''' <summary>
    ''' コントロールを白地のビットマップに描かせ、その画像を返します。
    ''' </summary>
    Public Function PaintControl(ByVal ctl As Control) As Bitmap
        ' Cleared to white first, so whatever the control leaves unpainted stays white and can be
        ' told apart from what it drew.
        Dim bmp As New Bitmap(ctl.Width, ctl.Height)
        Using g As Graphics = Graphics.FromImage(bmp)
            g.Clear(Color.White)
        End Using
        ctl.DrawToBitmap(bmp, New Rectangle(0, 0, ctl.Width, ctl.Height))
        Return bmp
    End Function

    ''' <summary>
    ''' 画像のうち、指定の色でない画素の数を数えます。
    ''' </summary>
    Public Function CountPixelsNot(ByVal bmp As Bitmap, ByVal myColor As Color, Optional ByVal area As Rectangle = Nothing) As Integer
        ' A default Rectangle is empty, so leaving out area counts the whole image.
        If area.IsEmpty Then area = New Rectangle(0, 0, bmp.Width, bmp.Height)
        Dim intCount As Integer = 0
        ' Right and Bottom are one past the area, hence the -1.
        For x As Integer = area.Left To area.Right - 1
            For y As Integer = area.Top To area.Bottom - 1
                ' Compares full ARGB values, so a pixel that differs only in alpha also counts.
                If bmp.GetPixel(x, y).ToArgb() <> myColor.ToArgb() Then intCount += 1
            Next
        Next
        Return intCount
    End Function

End Module
