' Turns a typed equation string into a tree of drawable pieces and paints it as a 2D graphic
' entity with GDI+. The text first goes through cReportEquationConverter, which splits it into
' tokens and wraps each one in a MathML-style tag. The converter then rewrites ^, _, / and sqrt
' into msup, msub, mfrac and msqrt groups around their neighbours, and the joined tag list is kept
' in mMathXML. cReportEquationParser and cMathElement parse that string recursively and map each
' tag to a row, item, fraction or square-root object derived from cReportDrawEquationBase, held
' under the mEquation collection. Rows, items and fractions cache their width and height in
' MeasureString, and Draw2D places pieces from those cached sizes, so a piece has to be measured
' before it is placed; the script size ratio and positions are shared statics read by every box.
Imports System.ComponentModel
Imports System.Drawing
Imports System.Drawing.Drawing2D
Imports System.Text

Imports ZENLELIX.LorvoLix.Common

Namespace Gr2D

  ''' <summary>
  ''' Holds the equation text together with its derived markup and drawable tree. Constructors that
  ''' take text, SetParameters and Duplicate rebuild that tree, while UpdateParameters, Move and
  ''' Scale change only placement or style.
  ''' </summary>
  <ZENLELIXCommon.cClassID("bf69a01f-94f1-4a59-8489-1b8b52d2b791")>
  Public Class cEquationBox
    Implements iGraphicEntity2D, IComparable, Common.iXMLDataFile

#Region " xxxx EQUATION - Nested Classes and Enumeration for Implementation of Equation XXXX "
#Region "EQUATION * Nested Types"
#Region " EQUATION Namespace Private Classes "
    ''' <summary>
    ''' Kind of enclosure a row is drawn inside. In the shown row code only SquareRoot changes
    ''' layout: it adds a left margin of a fifth of the row height and draws the root sign.
    ''' </summary>
    Private Enum EnumEquationContainer
      None
      Parenthesis
      Bracket
      CurlyBracket
      SquareRoot
    End Enum

    ''' <summary>
    ''' Entry point of the markup parse: it flattens the string to one line and lets a single root
    ''' cMathElement build the whole drawing tree from it.
    ''' </summary>
    Private Class cReportEquationParser

      Private mMathML As String
      Private mList As List(Of String) = New List(Of String)
      Private mMathMLElement As cMathElement
      Private mEquationCollection As cReportDrawEquationCollection = New cReportDrawEquationCollection

      Public Sub New(ByVal inMathML As String)

        mMathML = inMathML
        ParseToList()

      End Sub

      Private Sub ParseToList()

        ' The converter puts every token on its own line, so the breaks have to go. Otherwise a
        ' break token would sit between tags, and ParseContent stops at the first token that has
        ' no closing tag.
        mMathML = mMathML.Replace(vbCrLf, "")

        mMathMLElement = New cMathElement(mMathML)
        mEquationCollection.Add(mMathMLElement.Equation)

      End Sub

      ''' <summary>
      ''' Reads through to the root element. When the root holds more than one piece, its Equation
      ''' builds a new wrapping row on every call, so callers should read it once.
      ''' </summary>
      Public ReadOnly Property Equation() As cReportDrawEquationBase
        Get
          Return mMathMLElement.Equation
        End Get
      End Property

    End Class

    ''' <summary>
    ''' One node of the markup: its own tag in mElement, its child nodes in mContent and the draw
    ''' objects built for it in mEquation. Each child's text is parsed by a new cMathElement, so the
    ''' whole tree is built recursively inside the constructor.
    ''' </summary>
    Private Class cMathElement

      Private mList As List(Of String) = New List(Of String)
      Private mContent As List(Of cMathElement) = New List(Of cMathElement)
      Private mElement As String
      Private mXML As String
      Private mEquation As List(Of cReportDrawEquationBase) = New List(Of cReportDrawEquationBase)

      Public Sub New(ByVal inXML As String)

        mXML = inXML
        ' mfenced tags become literal parenthesis items before tokenizing, so a group reaches the
        ' renderer as "(", its content and ")" side by side. ComputeParenthesisHeight later pairs
        ' those items to size the brackets.
        mXML = ProcessFenced(inXML)
        ' Blank input leaves both lists empty, so Equation then returns an empty row instead of
        ' Nothing.
        If mXML.Trim <> "" Then
          ' Any failure in the three steps is swallowed, and the element keeps whatever children
          ' and draw objects were added before it. The order matters because each step reads what
          ' the previous one filled.
          Try
            ParseToList(mXML)
            ParseContent()
            ParseToRenderer()
          Catch ex As Exception
          End Try
        End If

      End Sub

      Private Function ProcessFenced(ByVal inXML As String) As String

        inXML = inXML.Replace("<mfenced>", "<mi>(</mi>")
        inXML = inXML.Replace("</mfenced>", "<mi>)</mi>")
        Return inXML

      End Function

      ''' <summary>
      ''' Maps this node's tag to draw objects, using the Equation of each child already built. A
      ''' text leaf has its raw text as mElement and matches no case, so it adds nothing itself; its
      ''' parent mi, mn or mo reads the text through Element.
      ''' </summary>
      Private Sub ParseToRenderer()

        Select Case mElement


          Case "<mfenced>" 'stack the mfenced content to mn object

            If mContent.Count <> 0 Then

              ' The first child seeds the row and the rest are appended in order, so the group
              ' draws left to right as one piece.
              Dim Equation As cReportDrawEquation = New cReportDrawEquation(mContent(0).Equation, 0, 0)
              Equation.Container = EnumEquationContainer.Parenthesis

              For i = 1 To mContent.Count - 1

                Equation.Add(mContent(i).Equation)

              Next

              mEquation.Add(Equation)

            End If

          Case "<msqrt>"

            ' Every child goes into one row marked SquareRoot, so the root sign spans all of them;
            ' an msqrt with no children yields nothing.
            If mContent.Count <> 0 Then

              Dim Equation As cReportDrawEquation = New cReportDrawEquation(mContent(0).Equation, 0, 0)

              Equation.Container = EnumEquationContainer.SquareRoot

              For i = 1 To mContent.Count - 1
                Equation.Add(mContent(i).Equation)
              Next

              mEquation.Add(Equation)

            End If

          Case "<mfrac>"

            If mContent.Count <> 0 Then

              ' Only the first two children are used, as numerator and denominator. With a single
              ' child, mContent(1) is out of range and the constructor's Try catches it, leaving
              ' this node with no draw object.
              Dim Equation As cReportDrawEquationFraction = New cReportDrawEquationFraction(mContent(0).Equation, mContent(1).Equation, 0, 0)

              mEquation.Add(Equation)

            End If

          Case "<msup>"

            ' The converter places the base first and the exponent last. For "(a+b)^2" the
            ' children here are "(", a, +, b, ")", 2; the branch below joins the plain items into
            ' one item with text "(a+b)" and hangs 2 on it as a superscript piece.
            If mContent.Count <> 0 Then

              If TypeOf mContent(0).Equation Is cReportDrawEquationItem Then

                Dim DrawItem As cReportDrawEquationItem = TryCast(mContent(0).Equation, cReportDrawEquationItem)

                If DrawItem Is Nothing Then Return

                Dim DrawItem2 As cReportDrawEquationItem = Nothing
                If DrawItem.Text = "(" Then
                  Dim Fraction As Boolean = False
                  Dim bFraction As Boolean = False
                  Dim i As Integer

                  ' Walks the middle children only, keeping the last child for the exponent. Plain
                  ' items are appended to the opening text until ")" is met. A fraction child
                  ' instead pushes the "(" item and a rebuilt fraction as separate pieces and sets
                  ' Fraction. A child from an mrow pushes the "(" and itself separately and sets
                  ' bFraction, after which texts are no longer appended. Any other kind of child
                  ' is skipped.
                  For i = 1 To mContent.Count - 2

                    DrawItem2 = TryCast(mContent(i).Equation, cReportDrawEquationItem)

                    If DrawItem2 Is Nothing Then

                      Dim fractionDraw = TryCast(mContent(i).Equation, cReportDrawEquationFraction)

                      If fractionDraw IsNot Nothing Then
                        Try
                          ' The fraction is rebuilt from its top and bottom rows rather than
                          ' reused as it stands.
                          Dim newFraction = New cReportDrawEquationFraction(fractionDraw.TopEquation, fractionDraw.BottomEquation, 0, 0)
                          mEquation.Add(DrawItem)
                          mEquation.Add(newFraction)
                          Fraction = True
                        Catch ex As Exception
                        End Try
                      Else
                        Continue For
                      End If

                    Else
                      If mContent(i).Element = "<mrow>" Then
                        bFraction = True
                        mEquation.Add(DrawItem)
                        mEquation.Add(DrawItem2)
                      End If


                      If DrawItem2.Text = ")" Then
                        If Fraction Then
                          Exit For
                        Else
                          If Not bFraction Then
                            DrawItem.Text += DrawItem2.Text
                          End If


                          Exit For
                        End If

                      Else
                        If Not bFraction Then
                          DrawItem.Text += DrawItem2.Text
                        End If
                      End If
                    End If
                  Next


                  ' Resumes at the index where the first loop stopped. When that loop ended on
                  ' ")", the check below exits at once. When it ran out without meeting ")", i is
                  ' Count - 1 and this loop reads the last child.
                  For i = i To mContent.Count - 1

                    DrawItem2 = TryCast(mContent(i).Equation, cReportDrawEquationItem)

                    If DrawItem2 IsNot Nothing Then

                      If DrawItem2.Text = ")" Then
                        Exit For
                      Else
                        DrawItem.Text += DrawItem2.Text
                      End If

                    End If

                  Next

                  ' Picks the piece that carries the exponent. After a fraction or mrow it is the
                  ' item last read by the loops, normally the ")"; otherwise it is the merged
                  ' "(...)" item.
                  If Fraction Then
                    DrawItem2.SuperScriptItem = mContent(mContent.Count - 1).Equation
                    mEquation.Add(DrawItem2)
                  Else
                    If Not bFraction Then
                      DrawItem.SuperScriptItem = mContent(mContent.Count - 1).Equation
                      mEquation.Add(DrawItem)
                    Else
                      DrawItem2.SuperScriptItem = mContent(mContent.Count - 1).Equation
                      mEquation.Add(DrawItem2)
                    End If

                  End If

                Else

                  ' A plain base with no superscript yet takes the exponent directly. A base that
                  ' already has one is wrapped in a new item, so its existing script is kept and
                  ' the new exponent hangs on the wrapper.
                  If DrawItem.SuperScript = "" And DrawItem.SuperScriptItem Is Nothing Then
                    DrawItem.SuperScriptItem = mContent(1).Equation
                    mEquation.Add(DrawItem)
                  Else
                    Dim Equation As cReportDrawEquationItem = New cReportDrawEquationItem(mContent(0).Equation, mContent(1).Equation, Nothing)
                    mEquation.Add(Equation)
                  End If

                End If
              Else
                ' A base that is a row or a fraction is wrapped in a new item whose text piece is
                ' that base, with the exponent as its superscript piece.
                Dim Equation As cReportDrawEquationItem = New cReportDrawEquationItem(mContent(0).Equation, mContent(1).Equation, Nothing)
                mEquation.Add(Equation)
              End If

            End If

          Case "<msub>"

            If mContent.Count <> 0 Then

              ' Same rule as msup, without the bracket handling. A plain item with neither
              ' subscript text nor a subscript piece takes the second child directly; anything
              ' else is wrapped in a new item that carries it as the subscript piece. Only the
              ' first two children are read.
              If TypeOf mContent(0).Equation Is cReportDrawEquationItem Then

                Dim DrawItem As cReportDrawEquationItem = TryCast(mContent(0).Equation, cReportDrawEquationItem)

                If DrawItem Is Nothing Then Return
                If (DrawItem.Subscript = "" OrElse DrawItem.Subscript Is Nothing) And DrawItem.SubScriptItem Is Nothing Then
                  DrawItem.SubScriptItem = mContent(1).Equation
                  mEquation.Add(DrawItem)
                Else
                  Dim Equation As cReportDrawEquationItem = New cReportDrawEquationItem(mContent(0).Equation, Nothing, mContent(1).Equation)
                  mEquation.Add(Equation)
                End If

              Else

                Dim Equation As cReportDrawEquationItem = New cReportDrawEquationItem(mContent(0).Equation, Nothing, mContent(1).Equation)
                mEquation.Add(Equation)

              End If

            End If

          Case "<mi>", "<mn>", "<mo>"

            If mContent.Count <> 0 Then

              ' A child that is itself a tag is wrapped as a piece, and a text child becomes the
              ' item's Text. The second test keeps a child whose whole text is the single
              ' character "<" on the text path, since its first character alone would look like a
              ' tag. Example: "<mi>x</mi>" has the text child "x", giving an item with Text "x".
              If mContent(0).Element(0) = "<" AndAlso (mContent(0).Element(0) = "<" And mContent(0).Element.Length = 1) = False Then

                Dim Equation As cReportDrawEquationItem = New cReportDrawEquationItem(mContent(0).Equation, Nothing, Nothing)
                mEquation.Add(Equation)

              Else

                Dim Equation As cReportDrawEquationItem = New cReportDrawEquationItem(mContent(0).Element, Nothing, Nothing)
                mEquation.Add(Equation)

              End If

            End If

          ' Grouping tags add their children's objects as separate entries. Equation later returns
          ' them inside one new row, or returns the lone object directly when there is just one.
          Case "<math>", "<mrow>"

            For i = 0 To mContent.Count - 1

              mEquation.Add(mContent(i).Equation)

            Next

        End Select

      End Sub

      ''' <summary>
      ''' Cuts the string into tags and the text runs between them, in order. Example:
      ''' "&lt;mi&gt;x&lt;/mi&gt;&lt;mn&gt;2&lt;/mn&gt;" gives "&lt;mi&gt;", "x", "&lt;/mi&gt;",
      ''' "&lt;mn&gt;", "2", "&lt;/mn&gt;".
      ''' </summary>
      Private Sub ParseToList(ByVal inElement As String)

        inElement = inElement.Trim

        Do While True
          Dim strElement As String = GetFirstElement(inElement)
          ' An empty result comes from an opening "<" with no ">" after it, because
          ' GetFirstElement then returns an empty substring; tokenizing stops there.
          If strElement <> "" Then
            mList.Add(strElement)
            inElement = inElement.Remove(0, strElement.Length)
          Else
            Exit Do
          End If
          If inElement.Length = 0 Then Exit Do
        Loop

      End Sub

      ''' <summary>
      ''' Takes the first token as this node's tag, finds its matching close, strips both, then
      ''' splits what lies between into child strings, each running from a tag through its own
      ''' matching close. A first token that is not a tag marks a text leaf, which keeps no
      ''' children.
      ''' </summary>
      Private Sub ParseContent()

        ' The tag passes through xApp.ToGreekCharacter before use, and its closing tag is then
        ' looked up with the converted value.
        mElement = xApp.ToGreekCharacter(mList(0))

        Dim intClose As Integer = GetClosingElement(0, mElement)

        If mElement.IndexOf("<") <> 0 Then

        Else

          ' An element with no matching close builds no children, so it draws nothing.
          If intClose = -1 Then Exit Sub

          ' The close is removed before index 0 so that intClose still points at it; removing the
          ' opening tag first would shift the close down by one.
          mList.RemoveAt(intClose)
          mList.RemoveAt(0)

          Do While True
            If mList.Count = 0 Then Exit Do

            Dim objElement As New StringBuilder
            Dim bXML As String = mList(0)
            intClose = GetClosingElement(0, bXML)

            ' A token with no matching close, such as the text "x" inside an mi, becomes a leaf
            ' child when not blank. The loop ends there, so nothing after it in this element is
            ' parsed.
            If intClose = -1 Then
              If bXML.Trim <> "" Then
                mContent.Add(New cMathElement(bXML))
              End If
              Exit Do
            End If

            Dim i As Integer
            ' Joins tokens 0 through the close into one string for the child, then drops exactly
            ' those tokens so the next child starts at index 0.
            For i = 0 To intClose
              objElement.Append(mList(i))
            Next

            mContent.Add(New cMathElement(objElement.ToString))

            Dim j As Integer
            For j = 0 To intClose
              mList.RemoveAt(0)
            Next

          Loop

        End If

      End Sub

      ''' <summary>
      ''' Returns the leading tag up to and including its "&gt;", or the text up to the next "&lt;",
      ''' or all of the rest when no "&lt;" follows.
      ''' </summary>
      Private Function GetFirstElement(ByVal dXML As String) As String

        If dXML.Length = 0 Then
          Return ""
        Else
          Try

            If dXML(0) = "<" Then
              Dim int As Integer = dXML.IndexOf(">")
              Return dXML.Substring(0, int + 1)
            Else
              Dim int As Integer = dXML.IndexOf("<")
              If int = -1 Then
                Return dXML
              Else
                Return dXML.Substring(0, int)
              End If
            End If

          Catch ex As Exception
            Return dXML
          End Try
        End If

      End Function

      ''' <summary>
      ''' Finds the index of the tag that closes dElement, counting repeated opening tags of the
      ''' same name so nested copies are skipped. Example: "&lt;mrow&gt;", "&lt;mrow&gt;",
      ''' "&lt;/mrow&gt;", "&lt;/mrow&gt;" from 0 counts 1, 2, 1, 0 and returns 3. It returns -1
      ''' when the depth never comes back to zero.
      ''' </summary>
      Private Function GetClosingElement(ByVal dElementIndex As Integer, ByVal dElement As String) As Integer

        Dim intSameTag As Integer = 0
        Dim strClose As String = "</" & dElement.Substring(1, dElement.Length - 1)

        ' A one-character token, such as a single letter or digit, gives just "</" here and is
        ' reported as having no close; this is how text leaves are recognised.
        If strClose = "</" Then Return -1

        Dim i As Integer
        For i = dElementIndex To mList.Count - 1

          If mList(i) = dElement Then
            intSameTag = intSameTag + 1
          ElseIf mList(i) = strClose Then
            intSameTag = intSameTag - 1
            If intSameTag <= 0 Then
              Return i
            End If
          End If

        Next

        Return -1

      End Function

      Public ReadOnly Property Element() As String
        Get
          Return mElement
        End Get
      End Property

      Public ReadOnly Property Content() As List(Of cMathElement)
        Get
          Return mContent
        End Get
      End Property

      ''' <summary>
      ''' A single object is returned as it is. Zero or several objects are put into a new row each
      ''' time this is read, so two reads give two different rows holding the same children.
      ''' </summary>
      Public ReadOnly Property Equation() As cReportDrawEquationBase
        Get
          If mEquation.Count = 1 Then
            Return mEquation(0)
          Else

            Dim myEquation As cReportDrawEquation = New cReportDrawEquation

            For Each obj As cReportDrawEquationBase In mEquation
              myEquation.Add(obj)
            Next

            Return myEquation
          End If
        End Get
      End Property

    End Class

#Region "cReportEquationConverter"
    ''' <summary>
    ''' Turns the typed equation into a list of markup tokens. ToList splits the text,
    ''' ProcessEquation tags each token and groups operators with their operands, and
    ''' RemoveSpecialChars drops the leftover markers; XML joins the result inside a math element.
    ''' </summary>
    Private Class cReportEquationConverter

      Private mResult As StringBuilder = New StringBuilder
      Private mEquation As String
      Private mList As List(Of String) = New List(Of String)
      Private mCloseTag As String
      Private mOnFence As Boolean


      Public Sub New(ByVal inEquation As String)

        mEquation = inEquation
        ToList()
        ' Both later passes index the list directly, so they run only when it has tokens;
        ' all-space text gives an empty math element.
        If mList.Count > 0 Then
          ProcessEquation()
          RemoveSpecialChars()
        End If
      End Sub

      ''' <summary>
      ''' Splits the text into tokens: a run of digits with "." or "," forms one number, a run of
      ''' letters one word, and "&amp;" through ";" one entity. Any other character stands alone,
      ''' and spaces and tabs are dropped. Example: "12.5+ab" gives "12.5", "+", "ab".
      ''' </summary>
      Private Sub ToList()

        Dim bString As String = ""
        Dim bNumber As Boolean = False
        Dim bMultiLetters As Boolean = False
        Dim bSpecialChar As Boolean = False


        Dim i As Integer

        For i = 0 To mEquation.Length - 1

          Select Case True

            ' Select Case True takes the first condition that holds, so order matters. Inside an
            ' entity, letters are taken by the case after "&" before the general letter case can
            ' claim them, and ";" ends the entity.
            Case IsNumeric(mEquation(i)), mEquation(i) = ".", mEquation(i) = ","

              bString = bString & mEquation(i)
              bNumber = True

            Case mEquation(i) = "&"

              ' A pending number or word is pushed before the entity starts, so the two stay
              ' separate tokens.
              If bNumber Or bMultiLetters Then
                bNumber = False
                bMultiLetters = False
                mList.Add(bString)
              End If
              bString = mEquation(i)
              bSpecialChar = True

            Case bSpecialChar And (mEquation(i) >= "A" And mEquation(i) <= "Z" Or mEquation(i) >= "a" And mEquation(i) <= "z")


              bString = bString & mEquation(i)

            Case mEquation(i) = ";"

              bString = bString & mEquation(i)
              bSpecialChar = False


            Case mEquation(i) >= "A" And mEquation(i) <= "Z" Or mEquation(i) >= "a" And mEquation(i) <= "z"

              bString = bString & mEquation(i)
              bMultiLetters = True

            ' Any other character first pushes the pending number, word or entity, then becomes a
            ' one-character token of its own.
            Case Else

              If bNumber Then
                mList.Add(bString)
                bNumber = False
                bMultiLetters = False
              ElseIf bMultiLetters Then
                mList.Add(bString)
                bMultiLetters = False
              ElseIf bSpecialChar Then
                mList.Add(bString)
                bSpecialChar = False
              End If

              bString = mEquation(i)


          End Select

          ' With no run open, the token just built is pushed at once unless it is a space or tab.
          ' An open run is pushed only when another character ends it or, here, when the text ends
          ' inside it.
          If bNumber = False And bMultiLetters = False And bSpecialChar = False Then
            If bString <> " " And bString <> vbTab Then
              mList.Add(bString)
              bString = ""
            End If
          Else
            If i = mEquation.Length - 1 Then
              mList.Add(bString)
            End If
          End If

        Next

      End Sub

      ''' <summary>
      ''' The first pass tags every token, and operator tokens come back unchanged so the second
      ''' pass can find them. The second pass rewrites operators around their neighbours. After a
      ''' rewrite the same index is checked again, because the insertion before it shifted the list
      ''' and the operator itself became "{x}".
      ''' </summary>
      Private Sub ProcessEquation()

        Dim intCount As Integer

        For intCount = 0 To mList.Count - 1
          mList(intCount) = ProcessOperands(mList(intCount), intCount)
        Next

        intCount = 0
        Do While True
          Dim bRepeat As Boolean = ProcessSpecialChars(mList(intCount), intCount)
          If bRepeat Then intCount = intCount - 1
          intCount = intCount + 1
          If intCount > mList.Count - 1 Then Exit Do
        Loop

      End Sub

      ''' <summary>
      ''' Drops the "{x}" placeholders left by the operator pass, and any "[" or "]" token. The
      ''' index steps back after each removal so the item that slid into its place is checked too.
      ''' </summary>
      Private Sub RemoveSpecialChars()

        Dim intCount As Integer
        Do While True

          If mList(intCount) = "{x}" Or mList(intCount) = "[" Or mList(intCount) = "]" Then
            mList.RemoveAt(intCount)
            intCount = intCount - 1
          End If
          intCount = intCount + 1
          If intCount > mList.Count - 1 Then Exit Do
        Loop

      End Sub

      ''' <summary>
      ''' Maps one token to markup: numbers and the signs + - * = ≠ become mn, "(" and ")" open and
      ''' close mfenced, and "&lt;" and "&gt;" open and close mrow. A lone "&amp;" is emptied, and
      ''' sqrt, /, ^ and _ are returned unchanged for the operator pass. Everything else becomes mi.
      ''' </summary>
      Private Function ProcessOperands(ByVal inString As String, ByVal inIndex As Integer) As String

        If IsNumeric(inString) Then
          Return String.Format("<mn>{0}</mn>", inString)
        ElseIf inString = "+" Or inString = "-" Or inString = "*" Or inString = "=" Or inString = "≠" Then
          Return String.Format("<mn>{0}</mn>", inString)
        ElseIf inString = "(" Then
          Return "<mfenced>"
        ElseIf inString = ")" Then
          Return "</mfenced>"
        ElseIf inString = "<" Then
          Return "<mrow>"
        ElseIf inString = ">" Then
          Return "</mrow>"
        ElseIf (inString >= "A" And inString <= "Z" Or inString >= "a" And inString <= "z") And inString.ToLower <> "sqrt" Then
          Return String.Format("<mi>{0}</mi>", inString)
        ElseIf inString.Substring(0) = "&" Then
          Return ""
        Else

          Select Case inString
            Case "sqrt", "cbrt", "/", "^", "_"
            Case Else
              Return String.Format("<mi>{0}</mi>", inString)
          End Select

          Return inString
        End If

      End Function

      ''' <summary>
      ''' For ^, _ and / it finds the first token of the left operand and inserts the opening tag
      ''' there, which moves the operator to inIndex + 1. It then marks the operator "{x}" and
      ''' inserts the closing tag after the right operand. Example: "&lt;mi&gt;a&lt;/mi&gt;", "^",
      ''' "&lt;mn&gt;2&lt;/mn&gt;" becomes "&lt;msup&gt;", "&lt;mi&gt;a&lt;/mi&gt;", "{x}",
      ''' "&lt;mn&gt;2&lt;/mn&gt;", "&lt;/msup&gt;". It returns False, changing nothing, when there
      ''' is no left operand.
      ''' </summary>
      Private Function ProcessSpecialChars(ByVal inString As String, ByVal inIndex As Integer) As Boolean

        Dim int1 As Integer
        Dim int2 As Integer
        Dim int3 As Integer
        Dim int4 As Integer

        If inString = "^" Then

          int1 = SearchBackward(inIndex)
          If int1 <> -1 Then
            mList.Insert(int1, "<msup>")
            mList(inIndex + 1) = "{x}"
          Else
            Return False
          End If

          int1 = SearchForward(inIndex + 1)
          If int1 <> -1 Then
            mList.Insert(int1 + 1, "</msup>")
          End If

          Return True

        ElseIf inString = "_" Then

          int2 = SearchBackward(inIndex)
          If int2 <> -1 Then
            mList.Insert(int2, "<msub>")
            mList(inIndex + 1) = "{x}"
          Else
            Return False
          End If

          int2 = SearchForward(inIndex + 1)
          If int2 <> -1 Then
            mList.Insert(int2 + 1, "</msub>")
          End If

          Return True

        ElseIf inString = "/" Then

          int3 = SearchBackward(inIndex)
          If int3 <> -1 Then
            mList.Insert(int3, "<mfrac>")
            mList(inIndex + 1) = "{x}"
          Else
            Return False
          End If

          int3 = SearchForward(inIndex + 1)
          If int3 <> -1 Then
            mList.Insert(int3 + 1, "</mfrac>")
          End If

          Return True

        ElseIf inString.ToLower = "sqrt" Then

          ' sqrt has only a right operand: the token itself becomes "<msqrt>" and the close goes
          ' after the operand. Example: "sqrt", "<mfenced>", "<mi>x</mi>", "</mfenced>" gets
          ' "</msqrt>" after the "</mfenced>".
          int4 = SearchForward(inIndex)
          If int4 <> -1 Then
            mList(inIndex) = "<msqrt>"
            mList.Insert(int4 + 1, "</msqrt>")
          Else
            Return False
          End If
          Return True

        End If

        Return False

      End Function

      ''' <summary>
      ''' Returns the index where the operand ending just before dElementIndex starts. That is the
      ''' preceding token itself if it does not close a group; otherwise it is the matching
      ''' "&lt;mfenced&gt;" or "&lt;mrow&gt;", found by counting nested closes. It returns -1 when
      ''' nothing lies before the index or no match is found.
      ''' </summary>
      Private Function SearchBackward(ByVal dElementIndex As Integer) As Integer

        Dim intCount As Integer = 0

        Dim i As Integer
        For i = dElementIndex - 1 To 0 Step -1

          If i = dElementIndex - 1 And mList(i) <> "</mfenced>" And mList(i) <> "</mrow>" Then
            Return i
          End If

          If mList(i) = "</mfenced>" Or mList(i) = "</mrow>" Then
            intCount = intCount + 1
          ElseIf mList(i) = "<mfenced>" Or mList(i) = "<mrow>" Then
            intCount = intCount - 1
            If intCount <= 0 Then
              Return i
            End If
          End If

        Next

        Return -1

      End Function

      ''' <summary>
      ''' Mirror of SearchBackward: the token right after dElementIndex, or, when that token opens a
      ''' group, the index of the close that balances it. It returns -1 when the index is the last
      ''' token or the group never closes.
      ''' </summary>
      Private Function SearchForward(ByVal dElementIndex As Integer) As Integer

        Dim intCount As Integer = 0

        Dim i As Integer
        For i = dElementIndex + 1 To mList.Count - 1

          If i = dElementIndex + 1 And mList(i) <> "<mfenced>" And mList(i) <> "<mrow>" Then
            Return i
          End If

          If mList(i) = "<mfenced>" OrElse mList(i) = "<mrow>" Then
            intCount = intCount + 1
          ElseIf mList(i) = "</mfenced>" OrElse mList(i) = "</mrow>" Then
            intCount = intCount - 1
            If intCount <= 0 Then
              Return i
            End If
          End If

        Next

        Return -1

      End Function

      ''' <summary>
      ''' One token per line inside a math element; cReportEquationParser removes the line breaks
      ''' before parsing.
      ''' </summary>
      Public ReadOnly Property XML() As String
        Get
          Dim sBuilder As StringBuilder = New StringBuilder

          For Each s As String In mList
            sBuilder.Append(s + vbCrLf)
          Next

          Return "<math>" & vbCrLf & sBuilder.ToString & "</math>"

        End Get
      End Property

    End Class

#End Region

    ''' <summary>
    ''' A class, not a structure, so assigning one variable to another shares the same point;
    ''' changing X or Y through either changes it for both.
    ''' </summary>
    Private Class Point2S
      Public X As Double
      Public Y As Double

      Public Sub New()
      End Sub

      Public Sub New(inX As Double, inY As Double)
        Me.X = inX
        Me.Y = inY
      End Sub
    End Class

    ''' <summary>
    ''' Common base for every drawable piece: a position, text style, size and line counts, with
    ''' empty defaults that rows, items, fractions and root signs override. The base Width and
    ''' Height are always zero, and each derived type reports its own.
    ''' </summary>
    Private Class cReportDrawEquationBase
      Public Sub New()
        Me.Location = New Point2S()
      End Sub

      Public Sub New(inX As Double, inY As Double)
        Me.Location = New Point2S(inX, inY)
      End Sub

      Public Overridable Property Location() As Point2S = New Point2S()

      ''' <summary>
      ''' Style for scripts; items set it from TextProperty scaled by ScriptSizeRatio.
      ''' </summary>
      Public Property ScriptProperty() As sTextProperties

      Public Overridable Property TextProperty() As sTextProperties

      ''' <summary>
      ''' Shared by all pieces and all equation boxes in the process. cEquationBox exposes them as
      ''' instance properties, but those still write these shared values.
      ''' </summary>
      Public Shared Property ScriptSizeRatio() As Double
      Public Shared Property SubScriptPosition() As Double
      Public Shared Property SuperScriptPosition() As Double
      ''' <summary>
      ''' Number of stacked text lines the piece spans: 1 for plain text, top plus bottom for a
      ''' fraction, and the largest member for a row. Rows use it to centre shorter members
      ''' vertically.
      ''' </summary>
      Public Overridable Property Line() As Integer
      ''' <summary>
      ''' Line count of the enclosing row, handed down by the parent while drawing.
      ''' </summary>
      Public Overridable Property WorkingLine() As Integer
      ''' <summary>
      ''' Multiplier for a bracket's font size, set on the opening and closing brackets by the row's
      ''' ComputeParenthesisHeight; 1 draws them at normal size.
      ''' </summary>
      Public Overridable Property ParenthesisHeight() As Integer = 1

      ''' <summary>
      ''' Defaults: scripts at half the base size. The two positions are factors that items test
      ''' against zero and use to shift script text.
      ''' </summary>
      Shared Sub New()
        ScriptSizeRatio = 0.5
        SubScriptPosition = 0.9
        SuperScriptPosition = 0.1
      End Sub

      ''' <summary>
      ''' Plain pieces span one line; containers override this to combine their members.
      ''' </summary>
      Public Overridable Sub ComputeNumberofLines()
        Line = 1
      End Sub

      Public Overridable Function GetNumberOfLines() As Integer
        Return 1
      End Function

      Public Overridable ReadOnly Property Width() As Single
        Get
          Return 0
        End Get
      End Property


      Public Overridable ReadOnly Property Height() As Single
        Get
          Return 0
        End Get
      End Property

      Public Overridable Sub Draw2D(inPaper As System.Drawing.Graphics, inViewer As cGraphicViewerGDI)
      End Sub

      Public Overridable Sub MeasureString(inPaper As System.Drawing.Graphics, inViewer As cGraphicViewerGDI)
      End Sub

      Public Overridable Sub ComputeParenthesisHeight()
      End Sub

      ''' <summary>
      ''' Measures with Graphics.MeasureString in device units and converts the size to the viewer's
      ''' projected units. It then narrows non-numeric text: brackets and + or - to 70%, "⁄" to 68%,
      ''' one character to 90% and two characters to 95%. Example: a single letter measured 10 wide
      ''' counts as 9. Any failure returns a zero size.
      ''' </summary>
      Protected Function MeasureStringExact(inPaper As System.Drawing.Graphics, inViewer As cGraphicViewerGDI, inText As String, inTextProperty As sTextProperties) As SizeF
        Try
          ' Call up to the Height/Width calculation in cGraphic Viewer instead of the normal paper object.
          ' This sizeF normalizes everything based off of units inside the viewer.
          Dim mySz As New Size(Int32.MaxValue, Int32.MaxValue)
          Dim mySzF As SizeF
          Using myFont As Font = GetFont(inPaper, inViewer, inTextProperty, inText)
            mySzF = inPaper.MeasureString(inText, myFont)
          End Using
          ' Abs keeps both sizes positive, whatever sign the viewer's conversion gives.
          mySzF = New SizeF(Math.Abs(inViewer.DeviceToProjectedW(mySzF.Width)), Math.Abs(inViewer.DeviceToProjectedH(mySzF.Height)))

          If Not IsNumeric(inText) Then
            Select Case inText
              Case "[", "{", "(", "]", "}", ")"
                mySzF.Width = CSng(mySzF.Width * 0.7)
              Case "+", "-"
                mySzF.Width = CSng(mySzF.Width * 0.7)
              Case "⁄"
                mySzF.Width = CSng(mySzF.Width * 0.68)
              Case Else
                Select Case inText.Length - 1
                  Case 0
                    mySzF.Width = CSng(mySzF.Width * 0.9)
                  Case 1
                    mySzF.Width = CSng(mySzF.Width * 0.95)
                  Case Else
                End Select
            End Select
          End If

          MeasureStringExact = mySzF
        Catch ex As Exception
          MeasureStringExact = New Size(0, 0)
        End Try
      End Function

      ' Membuat font yang telah disesuaikan dengan konfigurasi text property
      Protected Function GetFont(inPaper As System.Drawing.Graphics, inViewer As cGraphicViewerGDI, inTextProperty As sTextProperties, inText As String) As Font
        ' Builds a new font from the text property's font. Bold text stays bold; otherwise numbers
        ' and ordinary symbols are italic, while sin, cos, tan, asin, acos, atan and brackets stay
        ' upright. The font from GetFont is disposed in Finally after its name and size are
        ' copied, so the caller owns only the returned font. Example: "x" and "2" come back
        ' italic, "sin" upright. Any error gives Arial 12.
        Dim myFont As Font = Nothing
        Try

          ' Initialize Font to be modified based off of config of Font Property
          myFont = inTextProperty.GetFont
          Dim myisMath As Boolean = False

          If IsNumeric(inText) Then
            myisMath = True
          ElseIf inText.Trim.ToLower = "sin" OrElse inText.Trim.ToLower = "cos" OrElse inText.Trim.ToLower = "tan" OrElse _
              inText.Trim.ToLower = "asin" OrElse inText.Trim.ToLower = "acos" OrElse inText.Trim.ToLower = "atan" OrElse _
              inText.Trim() = "{" OrElse inText.Trim() = "}" OrElse inText.Trim() = "(" OrElse inText.Trim() = ")" OrElse _
              inText.Trim() = "[" OrElse inText.Trim() = "]" Then
            myisMath = False
          Else
            myisMath = True
          End If

          ' Jika font text property dibuat in-Bold, maka myFont pun akan di-Bold
          If myFont.Bold Then
            Return New Font(myFont.Name, myFont.Size, FontStyle.Bold)
          Else
            If myisMath Then
              Return New Font(myFont.Name, myFont.Size, FontStyle.Italic)
            Else
              Return New Font(myFont.Name, myFont.Size)
            End If
          End If

        Catch ex As Exception
          Return New Font("Arial", 12)
        Finally
          If myFont IsNot Nothing Then myFont.Dispose()
        End Try
      End Function

      ' untuk Draw.String
      Protected Sub DrawString(inPaper As System.Drawing.Graphics, inViewer As cGraphicViewerGDI, inText As String, inTextProperty As sTextProperties, inPoint As Point2S)
        ' Converts the projected point to device coordinates with the viewer's width and height
        ' conversions and draws there; Using releases the font and brush.
        Dim myPtF As New PointF(inViewer.ProjectedToDeviceW(inPoint.X), inViewer.ProjectedToDeviceH(inPoint.Y))
        Using myFont As Font = GetFont(inPaper, inViewer, inTextProperty, inText), myBrush As Brush = inTextProperty.GetBrush
          inPaper.DrawString(inText, myFont, myBrush, myPtF)
        End Using
      End Sub

      ''' <summary>
      ''' Draws at the device point with its Y made positive. It then returns the measured size,
      ''' with "(", ")", the trigonometric names and "·" narrowed further to 75%.
      ''' </summary>
      Protected Function DrawAndMeasureString(inPaper As System.Drawing.Graphics, inViewer As cGraphicViewerGDI, inText As String, inTextProperty As sTextProperties, inPoint As sPoint2D) As SizeF
        Dim mySz As SizeF
        Dim myPtF As New PointF(inViewer.ProjectedToDeviceW(inPoint.X), Math.Abs(inViewer.ProjectedToDeviceH(inPoint.Y)))
        inPaper.DrawString(inText, GetFont(inPaper, inViewer, inTextProperty, inText), inTextProperty.GetBrush, myPtF)

        mySz = MeasureStringExact(inPaper, inViewer, inText, inTextProperty)

        Select Case inText.ToLower
          Case "(", ")"
            mySz.Width = CSng(mySz.Width * 0.75)
          Case "sin", "cos", "tan", "asin", "acos", "atan", "·"
            mySz.Width = CSng(mySz.Width * 0.75)
        End Select

        Return mySz
      End Function

      ''' <summary>
      ''' Draws the script as a cTextBox to the right of the base width, offset in Y from inPoint by
      ''' a quarter of the script height. dScriptSize and dBaseSize are sizes measured earlier.
      ''' </summary>
      Protected Sub DrawSuperscript(inPaper As System.Drawing.Graphics, inViewer As cGraphicViewerGDI, inBase As String, inScript As String, inBaseProperty As sTextProperties, inScriptProperty As sTextProperties, inPoint As Point2S, dScriptSize As SizeF, dBaseSize As SizeF)
        Dim myPtS As sPoint2D
        myPtS = New sPoint2D(inPoint.X + dBaseSize.Width, inPoint.Y + dScriptSize.Height * 0.25)
        With New cTextBox(inScript, myPtS, 0, False)
          .TextProperties = inScriptProperty
          .Draw2D(inPaper, inViewer)
        End With
      End Sub

      ''' <summary>
      ''' Measures base and script, draws the script at the same place DrawSuperscript uses, and
      ''' returns the script size so the caller can advance past it.
      ''' </summary>
      Protected Function DrawAndMeasureSuperscript(inPaper As System.Drawing.Graphics, inViewer As cGraphicViewerGDI, inBase As String, inScript As String, inBaseProperty As sTextProperties, inScriptProperty As sTextProperties, inPoint As sPoint2D) As SizeF
        Dim mySzBase As SizeF
        Dim myScriptFont As Font
        Dim mySzScript As SizeF
        Dim myPtS As sPoint2D

        mySzBase = MeasureStringExact(inPaper, inViewer, inBase, inBaseProperty)
        myScriptFont = GetFont(inPaper, inViewer, inScriptProperty, inScript)
        mySzScript = MeasureStringExact(inPaper, inViewer, inScript, inScriptProperty)
        myPtS = New sPoint2D(inPoint.X + mySzBase.Width, inPoint.Y + mySzScript.Height * 0.25)
        With New cTextBox(inScript, myPtS, 0, False)
          .TextProperties = inScriptProperty
          .Draw2D(inPaper, inViewer)
          Return mySzScript
        End With
      End Function

      ''' <summary>
      ''' Like the superscript version, but the Y offset is the base height less 1.25 script
      ''' heights. Example: a base 10 high and a script 4 high put the script 5 units from
      ''' inPoint.Y.
      ''' </summary>
      Protected Function DrawAndMeasureSubscript(inPaper As System.Drawing.Graphics, inViewer As cGraphicViewerGDI, inBase As String, inScript As String, inBaseProperty As sTextProperties, inScriptProperty As sTextProperties, inPoint As sPoint2D) As SizeF
        Dim mySzBase As SizeF
        Dim myScriptFont As Font
        Dim mySzScript As SizeF
        Dim myPtS As sPoint2D

        mySzBase = MeasureStringExact(inPaper, inViewer, inBase, inBaseProperty)
        myScriptFont = GetFont(inPaper, inViewer, inScriptProperty, inScript)
        mySzScript = MeasureStringExact(inPaper, inViewer, inScript, inScriptProperty)
        myPtS = New sPoint2D(inPoint.X + mySzBase.Width, inPoint.Y + (mySzBase.Height - (mySzScript.Height * 1.25)))

        With New cTextBox(inScript, myPtS, 0, False)
          .TextProperties = inScriptProperty
          .Draw2D(inPaper, inViewer)
          Return mySzScript
        End With
      End Function
    End Class

    ''' <summary>
    ''' Root container of an equation box. Unlike a row, it offsets each member in Y by the heights
    ''' of those before it, and it reports the widest member's width and the tallest member's
    ''' height.
    ''' </summary>
    Private Class cReportDrawEquationCollection
      Inherits cReportDrawEquationBase

      Protected pEquations As New List(Of cReportDrawEquationBase)
      Private pContainer As EnumEquationContainer = EnumEquationContainer.None
      Private pWidth As Single
      Private pHeight As Single

      Public Sub New()

      End Sub

      Public Sub New(inX As Double, inY As Double)
        MyBase.New(inX, inY)
      End Sub

      Public Property Container() As EnumEquationContainer
        Get
          Return pContainer
        End Get
        Set(value As EnumEquationContainer)
          pContainer = value
        End Set
      End Property

      Public Overrides ReadOnly Property Width() As Single
        Get
          Return pWidth
        End Get
      End Property

      Public Overrides ReadOnly Property Height() As Single
        Get
          Return pHeight
        End Get
      End Property

      Public Overrides Property TextProperty() As sTextProperties
        Get
          Return MyBase.TextProperty
        End Get
        Set(value As sTextProperties)
          MyBase.TextProperty = value

          For Each Equation As cReportDrawEquationBase In pEquations
            Equation.TextProperty = value
          Next
        End Set
      End Property

      ''' <summary>
      ''' Line is the largest count among the members, each recomputed first.
      ''' </summary>
      Public Overrides Sub ComputeNumberofLines()
        Line = 0
        For Each Equation As cReportDrawEquationBase In pEquations
          Equation.ComputeNumberofLines()
          If Line < Equation.Line Then Line = Equation.Line
        Next
      End Sub

      ''' <summary>
      ''' Adds up the members' counts rather than taking the largest.
      ''' </summary>
      Public Overrides Function GetNumberOfLines() As Integer
        Dim TotalLines As Integer = 0

        For Each Equation As cReportDrawEquationBase In pEquations
          TotalLines = TotalLines + Equation.GetNumberOfLines()
        Next

        Return TotalLines
      End Function

      ''' <summary>
      ''' Works in three passes: measure every member to find the tallest, let rows size their
      ''' brackets, then place and draw each member. Each member is measured again after drawing,
      ''' and those sizes feed the totals. Any error stops drawing silently.
      ''' </summary>
      Public Overrides Sub Draw2D(inPaper As System.Drawing.Graphics, inViewer As cGraphicViewerGDI)
        Try
          Dim Height As Single
          Dim mFontWidth As Single

          For Each Equation As cReportDrawEquationBase In pEquations
            Equation.MeasureString(inPaper, inViewer)
            If Height < Equation.Height Then Height = Equation.Height
          Next

          For Each Equation As cReportDrawEquationBase In pEquations
            Equation.ComputeParenthesisHeight()
          Next

          pHeight = 0 : pWidth = 0

          For Each Equation As cReportDrawEquationBase In pEquations

            Equation.Location.X = Location.X
            ' Each member is offset by pHeight, the running sum of the heights drawn so far.
            Equation.Location.Y = Location.Y - pHeight
            Equation.Draw2D(inPaper, inViewer)
            Equation.MeasureString(inPaper, inViewer)

            mFontWidth = Equation.Width
            pHeight = pHeight + Equation.Height

            If pWidth < mFontWidth Then pWidth = mFontWidth

          Next

          ' The reported height is the tallest member found in the first pass, not the stacked
          ' total just summed.
          pHeight = Height


        Catch ex As Exception

        End Try
      End Sub

      Public Sub Add(dEquation As cReportDrawEquationBase)
        pEquations.Add(dEquation)
      End Sub

      Public Sub Clear()
        pEquations.Clear()
      End Sub
    End Class

    ''' <summary>
    ''' A horizontal row: members are placed left to right, its width is their sum and its height
    ''' the tallest member. A SquareRoot container adds a margin and the root sign.
    ''' </summary>
    Private Class cReportDrawEquation
      Inherits cReportDrawEquationBase

      Protected pEquations As New List(Of cReportDrawEquationBase)
      Private pWidth As Single
      Private pHeight As Single
      Private pContainer As EnumEquationContainer = EnumEquationContainer.None

      Public Sub New()

      End Sub

      ''' <summary>
      ''' The first piece is required, and further pieces come through Add. The parser's msqrt case
      ''' sets Container afterwards instead of passing it here.
      ''' </summary>
      Public Sub New(inEquation As cReportDrawEquationBase, Optional inX As Single = 0, Optional inY As Single = 0, Optional inContainer As EnumEquationContainer = EnumEquationContainer.None)
        MyBase.New(inX, inY)
        Add(inEquation)

        pContainer = inContainer
      End Sub

      Public Overrides ReadOnly Property Width() As Single
        Get
          Return pWidth
        End Get
      End Property

      Public Overrides ReadOnly Property Height() As Single
        Get
          Return pHeight
        End Get
      End Property

      Public Overrides Property Location() As Point2S
        Get
          Return MyBase.Location
        End Get
        Set(value As Point2S)
          MyBase.Location = value
        End Set
      End Property

      ' pada bagian ini yang di set adalah instance dari cReportDrawEquationBase(Item/Collection/Equation) yang merupakan add-ons dari custom class cReportDrawEquation
      Public Overrides Property TextProperty() As sTextProperties
        Get
          Return MyBase.TextProperty
        End Get
        Set(value As sTextProperties)
          MyBase.TextProperty = value

          For Each Equation As cReportDrawEquationBase In pEquations
            Equation.TextProperty = value
          Next
        End Set
      End Property

      Public Property Container() As EnumEquationContainer
        Get
          Return pContainer
        End Get
        Set(value As EnumEquationContainer)
          pContainer = value
        End Set
      End Property

      ''' <summary>
      ''' Sums the member widths and keeps the tallest height. For a square root, the margin is a
      ''' fifth of the height left from the previous measure or draw, so the first measure adds no
      ''' margin. Example: members 3, 4 and 5 wide, up to 6 high, with 6 left from before, give
      ''' width 13.2 and height 6.
      ''' </summary>
      Public Overrides Sub MeasureString(inPaper As System.Drawing.Graphics, inViewer As cGraphicViewerGDI)
        Try

          Dim sqrtMargin As Single

          With Container
            If Container = EnumEquationContainer.SquareRoot Then sqrtMargin = pHeight / 5
          End With

          pWidth = 0 : pHeight = 0 : Line = 0



          ' Menghitung TOTAL PANJANG dan TOTAL LEBAR menggunakan bantuan 2 variabel : fontwidth + height
          If True Then
            For Each Equation As cReportDrawEquationBase In pEquations
              ' Line takes each member's count before that member is measured, so it reflects the
              ' last ComputeNumberofLines rather than this measure.
              If Line < Equation.Line Then Line = Equation.Line

              Equation.MeasureString(inPaper, inViewer)
              Dim fontwidth As Single = Equation.Width() ' lebar fontwidth di-set berdasarkan .Width() pada masing-masing element cReportDrawEquationBase (Item/Collection/Equation)

              pWidth = pWidth + fontwidth

              If pHeight < Equation.Height Then pHeight = Equation.Height
            Next

            ' jika cReportDrawEquation diberi "wadah" SquareRoot maka, pWidth (LEBAR TOTAL) ditambahkan dengan sqrtMargin
            pWidth = pWidth + sqrtMargin
          End If
        Catch ex As Exception

        End Try
      End Sub

      Public Overrides Sub ComputeNumberofLines()
        Line = 0
        For Each Equation As cReportDrawEquationBase In pEquations
          Equation.ComputeNumberofLines()
          If Line < Equation.Line Then Line = Equation.Line
        Next
      End Sub

      ''' <summary>
      ''' The largest member count, never less than 1.
      ''' </summary>
      Public Overrides Function GetNumberOfLines() As Integer
        Dim TotalLine As Integer = 1
        Dim intline As Integer

        For Each Equation As cReportDrawEquationBase In pEquations
          intline = Equation.GetNumberOfLines()
          If intline > TotalLine Then TotalLine = intline
        Next

        Return TotalLine
      End Function

      ''' <summary>
      ''' Scans members by index. An exact cReportDrawEquationItem holding "(", "[" or "{" gets its
      ''' bracket height from the overload below, and a nested row is handled recursively.
      ''' GetType.Equals requires the exact type, so fractions and collections are not looked into.
      ''' </summary>
      Public Overrides Sub ComputeParenthesisHeight()

        Dim intCount As Integer

        For Each Equation As cReportDrawEquationBase In pEquations

          Dim item As cReportDrawEquationItem

          If Equation.GetType.Equals(GetType(cReportDrawEquationItem)) Then

            item = DirectCast(Equation, cReportDrawEquationItem)

            If item.Text = "(" Then
              ComputeParenthesisHeight(intCount, 1)
            ElseIf item.Text = "[" Then
              ComputeParenthesisHeight(intCount, 2)
            ElseIf item.Text = "{" Then
              ComputeParenthesisHeight(intCount, 3)
            End If

          ElseIf Equation.GetType.Equals(GetType(cReportDrawEquation)) Then

            Equation.ComputeParenthesisHeight()

          End If

          intCount = intCount + 1

        Next

      End Sub

      ''' <summary>
      ''' Starts just after the opening bracket and counts same-kind brackets to find the match,
      ''' with dType 1, 2 and 3 meaning (, [ and {. Every non-item member in between raises the
      ''' height to its line count; items never do. Both brackets get the result. Example: "(", a
      ''' fraction with a one-line top and bottom, ")" gives height 2, so both brackets are drawn at
      ''' double font size.
      ''' </summary>
      Private Overloads Sub ComputeParenthesisHeight(ByVal dStart As Integer, ByVal dType As Integer)

        Dim i As Integer
        Dim intParenthesisHeight As Integer = 1
        Dim intOpenCloseCount As Integer = 1
        Dim lineCount As Integer

        For i = dStart + 1 To pEquations.Count - 1


          If pEquations(i).GetType.Equals(GetType(cReportDrawEquationItem)) Then

            Dim item As cReportDrawEquationItem = DirectCast(pEquations(i), cReportDrawEquationItem)

            Select Case dType
              Case 1
                If item.Text = "(" Then
                  intOpenCloseCount = intOpenCloseCount + 1
                ElseIf item.Text = ")" Then
                  intOpenCloseCount = intOpenCloseCount - 1
                  If intOpenCloseCount = 0 Then Exit For
                End If
              Case 2
                If item.Text = "[" Then
                  intOpenCloseCount = intOpenCloseCount + 1
                ElseIf item.Text = "]" Then
                  intOpenCloseCount = intOpenCloseCount - 1
                  If intOpenCloseCount = 0 Then Exit For
                End If
              Case 3
                If item.Text = "{" Then
                  intOpenCloseCount = intOpenCloseCount + 1
                ElseIf item.Text = "}" Then
                  intOpenCloseCount = intOpenCloseCount - 1
                  If intOpenCloseCount = 0 Then Exit For
                End If
            End Select

          Else

            lineCount = pEquations(i).GetNumberOfLines()
            If intParenthesisHeight < lineCount Then intParenthesisHeight = lineCount

          End If


        Next

        pEquations(dStart).ParenthesisHeight = intParenthesisHeight
        ' Without a match the loop ends with i equal to the count, and only the opening bracket is
        ' sized.
        If i < pEquations.Count Then pEquations(i).ParenthesisHeight = intParenthesisHeight

      End Sub


      ''' <summary>
      ''' Places members left to right from Location, drawing each at the running width. When
      ''' Container is SquareRoot, it then draws the root sign over the whole row.
      ''' </summary>
      Public Overrides Sub Draw2D(inPaper As System.Drawing.Graphics, inViewer As cGraphicViewerGDI)
        Try

          ' newPoint is the same Point2S object as Location, so the square-root shift below moves
          ' the row's own Location as well.
          Dim newPoint As Point2S = Location   ' titik koordinat X,Y ~ base row
          Dim sqrtMargin As Single

          ' fungsi CONTAINER: Membuat wadah berupa SquareRoot
          With Container
            If Container = EnumEquationContainer.SquareRoot Then ' apakah simbol akar? jika IYA maka,
              sqrtMargin = pHeight / 5 ' pemberian margin dengan nilai jarak pHeight/5

              newPoint.X = newPoint.X + sqrtMargin ' maka titik koordinat X row yang berkaitan akan di-geser sesuai dengan variabel sqrtMargin
            End If
          End With

          pWidth = 0

          For Each Equation As cReportDrawEquationBase In pEquations ' Proses perulangan akan mengolah setiap element (Item/Collection/Equation) yang ada di pEquations

            ' Line becomes the largest count seen so far and is handed down as WorkingLine.
            If Line < Equation.Line Then Line = Equation.Line
            Equation.WorkingLine = Line
            ' Mengukur lebar/panjang string (Item/Collection/Equation)
            Equation.MeasureString(inPaper, inViewer)
            ' Menghitung banyak baris string (Item/Collection/Equation)
            Equation.ComputeNumberofLines()
            Equation.Location = New Point2S(newPoint.X + pWidth, Location.Y - Equation.Height * (Equation.Line - Line) / 2)
            Equation.Draw2D(inPaper, inViewer)

            Dim fontwidth As Single = Equation.Width() ' lebar fontwidth di-set berdasarkan .Width() pada masing-masing element (Item/Collection/Equation)

            pWidth = pWidth + fontwidth

            If pHeight < Equation.Height Then pHeight = Equation.Height

          Next

          ' fungsi CONTAINER: Membuat wadah SquareRoot visual
          With Container
            If Container = EnumEquationContainer.SquareRoot Then ' apakah simbol akar? jika IYA maka,
              ' The sign is built from the shifted start, the members' total width and the tallest
              ' height, so it spans exactly what was just drawn.
              Dim newSqrt As New cReportDrawEquationSquareRoot(newPoint, pWidth, pHeight)
              newSqrt.Draw2D(inPaper, inViewer)
            End If
          End With

          ' pWidth (LEBAR TOTAL) ditambahkan dengan sqrtMargin
          pWidth = pWidth + sqrtMargin
        Catch ex As Exception

        End Try
      End Sub

      Public Sub Add(inEquation As cReportDrawEquationBase)
        pEquations.Add(inEquation)
      End Sub

      ''' <summary>
      ''' Each row of an n-by-3 array becomes one text item: column 0 holds the text, column 1 the
      ''' superscript and column 2 the subscript. Length / 3 gives the row count, so a 2-by-3 array
      ''' has Length 6 and adds two items.
      ''' </summary>
      Public Sub Add(inEquation As String(,))
        Dim mItem As cReportDrawEquationItem
        For i As Integer = 0 To CInt(inEquation.Length / 3 - 1)

          mItem = New cReportDrawEquationItem(inEquation(i, 0), inEquation(i, 1), inEquation(i, 2))
          pEquations.Add(mItem)

        Next
      End Sub
    End Class

    Partial Private Class cReportDrawEquationSquareRoot
      Inherits cReportDrawEquationBase

      Private mLocation As Point2S
      Private mHeight As Single
      Private mWidth As Single
      Private mPoints As List(Of Point2S)
      Private DrawProperties As sDrawProperties
      Private mSize As Double

      ''' <summary>
      ''' Draws the four points built by the constructor as one connected line; any drawing error is
      ''' ignored.
      ''' </summary>
      Public Overrides Sub Draw2D(inPaper As System.Drawing.Graphics, inViewer As cGraphicViewerGDI)
        Try
          DrawPolyline(inPaper, inViewer, DrawProperties, mPoints.ToArray)
        Catch ex As Exception

        End Try
      End Sub

    End Class

    ''' <summary>
    ''' The root sign around a row: a short tick, the V down to the bottom and up to the top-left of
    ''' the row, then the bar over its width. Y grows downward, as in the row layout.
    ''' </summary>
    Partial Private Class cReportDrawEquationSquareRoot
      ''' <summary>
      ''' inLocation is the top-left of the row the sign encloses, inWidth and inHeight its size; the
      ''' sign reaches a fifth of the height to the left of it.
      ''' </summary>
      Public Sub New(inLocation As Point2S, inWidth As Single, inHeight As Single)
        MyBase.New(inLocation.X, inLocation.Y)
        mLocation = inLocation
        mWidth = inWidth
        mHeight = inHeight
        mSize = inHeight / 5
        DrawProperties = New sDrawProperties(Color.Black, 1)
        mPoints = New List(Of Point2S)
        ' Example: Location (10, 20), width 30 and height 10 give mSize 2 and the points (8, 26),
        ' (9, 30), (10, 20) and (40, 20).
        mPoints.Add(New Point2S(inLocation.X - mSize, inLocation.Y + 0.6 * inHeight))
        mPoints.Add(New Point2S(inLocation.X - 0.5 * mSize, inLocation.Y + inHeight))
        mPoints.Add(New Point2S(inLocation.X, inLocation.Y))
        mPoints.Add(New Point2S(inLocation.X + inWidth, inLocation.Y))
      End Sub

      Public Overrides ReadOnly Property Width As Single
        Get
          Return mWidth
        End Get
      End Property

      Public Overrides ReadOnly Property Height As Single
        Get
          Return mHeight
        End Get
      End Property

      ''' <summary>
      ''' Draws the points joined in order, scaled to the device as the row text is.
      ''' </summary>
      Private Sub DrawPolyline(inPaper As System.Drawing.Graphics, inViewer As cGraphicViewerGDI, inDP As sDrawProperties, inPts() As Point2S)
        ' DrawLines needs at least two points, so with fewer nothing is drawn. The pen comes from
        ' the draw properties and is disposed after the call.
        If inPts.Length < 2 Then Exit Sub
        Dim myPts(inPts.Length - 1) As PointF
        For i As Integer = 0 To inPts.Length - 1
          myPts(i) = New PointF(inViewer.ProjectedToDeviceW(inPts(i).X), inViewer.ProjectedToDeviceH(inPts(i).Y))
        Next
        Dim myPen As System.Drawing.Pen = inDP.GetPen()
        inPaper.DrawLines(myPen, myPts)
        myPen.Dispose()
      End Sub
    End Class

    ''' <summary>
    ''' One base with optional scripts. The base is either plain text in mText or a nested piece in
    ''' mTextItem, and each script is either text or a piece; a piece takes precedence over text
    ''' when drawing and measuring.
    ''' </summary>
    Private Class cReportDrawEquationItem
      Inherits cReportDrawEquationBase

      Protected mTextItem As cReportDrawEquationBase
      Protected mSubScriptItem As cReportDrawEquationBase
      Protected mSuperScriptItem As cReportDrawEquationBase
      Protected mSubscript As String
      Protected mSuperScript As String
      Protected mWidth As Single
      Protected mHeight As Single
      Protected mTextWidth As Single
      Protected mTextHeight As Single
      Protected mText As String


      ''' <summary>
      ''' Sizes cached by MeasureString for the text-script drawing path.
      ''' </summary>
      Private mSuperscriptSize As SizeF
      Private mSubscriptSize As SizeF
      Private mBaseSize As SizeF

      ''' <summary>
      ''' Piece-based form: no text is set, so drawing follows the nested-piece path.
      ''' </summary>
      Public Sub New(inText As cReportDrawEquationBase, inSuperscript As cReportDrawEquationBase, inSubscript As cReportDrawEquationBase, Optional inX As Single = 0, Optional inY As Single = 0)
        Me.Location = New Point2S(inX, inY)
        mTextItem = inText
        mSuperScriptItem = inSuperscript
        mSubScriptItem = inSubscript
      End Sub

      ''' <summary>
      ''' Text form: the scripts default to empty strings, which draw nothing.
      ''' </summary>
      Public Sub New(inText As String, Optional inSuperscript As String = "", Optional ByVal inSubscript As String = "", Optional ByVal inX As Single = 0, Optional ByVal inY As Single = 0)
        Me.Location = New Point2S(inX, inY)
        mText = inText
        mSuperScript = inSuperscript
        mSubscript = inSubscript
      End Sub

      Public Property Subscript() As String
        Get
          Return mSubscript
        End Get
        Set(value As String)
          mSubscript = value
        End Set
      End Property

      Public Property SuperScript() As String
        Get
          Return mSuperScript
        End Get
        Set(value As String)
          mSuperScript = value
        End Set
      End Property

      Public Property SuperScriptItem() As cReportDrawEquationBase
        Get
          Return mSuperScriptItem
        End Get
        Set(value As cReportDrawEquationBase)
          mSuperScriptItem = value
        End Set
      End Property

      Public Property SubScriptItem() As cReportDrawEquationBase
        Get
          Return mSubScriptItem
        End Get
        Set(value As cReportDrawEquationBase)
          mSubScriptItem = value
        End Set
      End Property

      Public Overrides Property TextProperty() As sTextProperties
        Get
          Return MyBase.TextProperty
        End Get
        Set(value As sTextProperties)
          MyBase.TextProperty = value
          ' Scripts copy the base style at ScriptSizeRatio times its size, so with the default 0.5
          ' a size 12 base gives size 6 scripts. ScriptProperty is refreshed only here, so a
          ' change of ratio takes effect the next time TextProperty is set.
          ScriptProperty = New sTextProperties(value.Color, value.FontName, value.Size * ScriptSizeRatio, 0, value.VAlign, value.HAlign, value.Bold, value.Italic, value.FirstTab)
        End Set
      End Property

      Public Overrides ReadOnly Property Width As Single
        Get
          Return mWidth
        End Get
      End Property

      Public Overrides ReadOnly Property Height As Single
        Get
          Return mHeight
        End Get
      End Property

      Public Overrides Property Location() As Point2S
        Get
          Return MyBase.Location
        End Get
        Set(value As Point2S)
          MyBase.Location = value
        End Set
      End Property


      ''' <summary>
      ''' Draws the base, then the superscript, then the subscript, each placed from the sizes left
      ''' by the last MeasureString. Text bases get special handling: "*" is shown as "·", and
      ''' brackets and signs use a font scaled by ParenthesisHeight.
      ''' </summary>
      Public Overrides Sub Draw2D(inPaper As System.Drawing.Graphics, inViewer As cGraphicViewerGDI)
        Dim myScriptProperties As sTextProperties

        If mTextItem Is Nothing Then

          If mText = "*" Then

            DrawString(inPaper, inViewer, "·", TextProperty, Location)

          ElseIf mText = "[" OrElse mText = "(" Then

            ' A bracket's font is the base size times ParenthesisHeight, so with height 2 a
            ' 12-point bracket is drawn at 24.
            Dim bracketProps As New sTextProperties(TextProperty.Color, TextProperty.FontName, TextProperty.Size * ParenthesisHeight, 0, TextProperty.VAlign, TextProperty.HAlign, TextProperty.Bold, TextProperty.Italic, TextProperty.FirstTab)
            Dim myFractionPoint As Point2S = Location

            ' myFractionPoint and Location are the same Point2S. This therefore subtracts
            ' (ParenthesisHeight - 1) * mHeight / 2 from the opening bracket's own Location.Y
            ' before it is drawn; height 1 leaves it where it is.
            myFractionPoint.Y = myFractionPoint.Y - (ParenthesisHeight - 1) * mHeight / 2
            DrawString(inPaper, inViewer, mText, bracketProps, Location)

          ElseIf mText = "]" OrElse mText = ")" Then
            Dim bracketProps As New sTextProperties(TextProperty.Color, TextProperty.FontName, TextProperty.Size * ParenthesisHeight, 0, TextProperty.VAlign, TextProperty.HAlign, TextProperty.Bold, TextProperty.Italic, TextProperty.FirstTab)
            ' A closing bracket moves left by a fifth of its width, and its Y is reduced by the
            ' same half-height amount as the opener. Location is replaced here, and the parent row
            ' sets a new one before each draw.
            Location = New Point2S(Location.X - (mWidth * 0.2), Location.Y - (((ParenthesisHeight - 1) * mHeight) / 2))
            DrawString(inPaper, inViewer, mText, bracketProps, Location)

          ElseIf mText = "+" OrElse mText = "-" Then
            Dim bracketProps As New sTextProperties(TextProperty.Color, TextProperty.FontName, TextProperty.Size * ParenthesisHeight, 0, TextProperty.VAlign, TextProperty.HAlign, TextProperty.Bold, TextProperty.Italic, TextProperty.FirstTab)
            ' Signs also use the scaled font and move left by a fifth of their width, with no
            ' vertical shift.
            Location = New Point2S(Location.X - (mWidth * 0.2), Location.Y)
            DrawString(inPaper, inViewer, mText, bracketProps, Location)

          ElseIf mText = "{" Then

            Dim bracketProps As New sTextProperties(TextProperty.Color, TextProperty.FontName, TextProperty.Size * ParenthesisHeight, 0, TextProperty.VAlign, TextProperty.HAlign, TextProperty.Bold, TextProperty.Italic, TextProperty.FirstTab)
            ' Braces move only when taller than one line, and then left by their full width.
            If ParenthesisHeight > 1 Then Location = New Point2S(Location.X - mWidth, Location.Y - (((ParenthesisHeight - 1) * mHeight) / 2))
            DrawString(inPaper, inViewer, mText, bracketProps, Location)

          ElseIf mText = "}" Then

            Dim bracketProps As New sTextProperties(TextProperty.Color, TextProperty.FontName, TextProperty.Size * ParenthesisHeight, 0, TextProperty.VAlign, TextProperty.HAlign, TextProperty.Bold, TextProperty.Italic, TextProperty.FirstTab)
            If ParenthesisHeight > 1 Then Location = New Point2S(Location.X - mWidth, Location.Y - (((ParenthesisHeight - 1) * mHeight) / 2))
            DrawString(inPaper, inViewer, mText, bracketProps, Location)

          Else

            DrawString(inPaper, inViewer, mText, TextProperty, Location)

          End If


          myScriptProperties = ScriptProperty
        Else

          ' A nested base gets this item's style and position before it is drawn; WorkingLine is
          ' passed on after the draw.
          mTextItem.TextProperty = TextProperty
          mTextItem.Location = Location
          mTextItem.Draw2D(inPaper, inViewer)
          mTextItem.WorkingLine = WorkingLine
          myScriptProperties = ScriptProperty
        End If

        If mSuperScriptItem Is Nothing Then
          If mSuperScript IsNot Nothing AndAlso mSuperScript <> "" Then
            If SuperScriptPosition = 0 Then
              DrawSuperscript(inPaper, inViewer, mText, mSuperScript, TextProperty, ScriptProperty, Location, mSuperscriptSize, mBaseSize)
            Else
              Dim mPoints As Point2S = New Point2S(Location.X, Location.Y - (mHeight - mSuperScriptItem.Height) * SuperScriptPosition)
              DrawSuperscript(inPaper, inViewer, mText, mSuperScript, TextProperty, ScriptProperty, mPoints, mSuperscriptSize, mBaseSize)
            End If
          End If
        Else
          ' A superscript piece gets the script style and starts at the base's right edge. With a
          ' non-zero SuperScriptPosition it is shifted by half its height for each line beyond the
          ' first. Example: a two-line script 8 high is drawn with Y reduced by 4.
          mSuperScriptItem.TextProperty = myScriptProperties
          If SuperScriptPosition = 0 Then
            mSuperScriptItem.Location = New Point2S(Location.X + mTextWidth, Location.Y)
          Else
            mSuperScriptItem.Location = New Point2S(Location.X + mTextWidth, Location.Y - ((mSuperScriptItem.Line - 1) * mSuperScriptItem.Height) / 2)
          End If
          mSuperScriptItem.Draw2D(inPaper, inViewer)
        End If

        If mSubScriptItem Is Nothing Then
          If mSubscript IsNot Nothing AndAlso mSubscript <> "" Then
            If SubScriptPosition = 0 Then
              DrawSuperscript(inPaper, inViewer, mText, mSubscript, TextProperty, ScriptProperty, Location, mSubscriptSize, mBaseSize)
            Else
              Dim mPoint As New Point2S(Location.X, Location.Y - (mHeight - mSubScriptItem.Height) * SubScriptPosition)
              DrawSuperscript(inPaper, inViewer, mText, mSubscript, TextProperty, ScriptProperty, mPoint, mSubscriptSize, mBaseSize)
            End If
          End If
        Else

          ' The subscript piece is measured first because its own height sets its Y: it starts at
          ' the base's right edge, at Location.Y plus that height. Example: a subscript 5 high is
          ' placed at Y + 5.
          mSubScriptItem.TextProperty = myScriptProperties
          mSubScriptItem.MeasureString(inPaper, inViewer)
          SubScriptItem.Location = New Point2S(Location.X + mTextWidth, Location.Y + mSubScriptItem.Height)
          mSubScriptItem.Draw2D(inPaper, inViewer)
        End If


      End Sub

      ''' <summary>
      ''' The base text (or wrapped item) and the wider script beside it; the row places the next
      ''' piece after this width.
      ''' </summary>
      Public Overrides Sub MeasureString(inPaper As System.Drawing.Graphics, inViewer As cGraphicViewerGDI)
        ' Example: a base 10 wide with a superscript 4 wide and a subscript 6 wide gives width 16.
        ' Scripts never add to the height, which stays the base height.
        If mTextItem Is Nothing Then
          mBaseSize = MeasureStringExact(inPaper, inViewer, mText, TextProperty)
        Else
          mTextItem.TextProperty = TextProperty
          mTextItem.MeasureString(inPaper, inViewer)
          mBaseSize = New SizeF(mTextItem.Width, mTextItem.Height)
        End If
        mTextWidth = mBaseSize.Width : mTextHeight = mBaseSize.Height
        mSuperscriptSize = MeasureScript(inPaper, inViewer, mSuperScriptItem, mSuperScript)
        mSubscriptSize = MeasureScript(inPaper, inViewer, mSubScriptItem, mSubscript)
        mWidth = mTextWidth + Math.Max(mSuperscriptSize.Width, mSubscriptSize.Width)
        mHeight = mTextHeight
      End Sub

      ''' <summary>
      ''' A script piece is restyled with ScriptProperty and measured, and a text script is measured
      ''' in the script style. With no script the size is zero.
      ''' </summary>
      Private Function MeasureScript(inPaper As System.Drawing.Graphics, inViewer As cGraphicViewerGDI, inItem As cReportDrawEquationBase, inText As String) As SizeF
        If inItem Is Nothing Then
          If inText Is Nothing OrElse inText = "" Then Return New SizeF(0, 0)
          Return MeasureStringExact(inPaper, inViewer, inText, ScriptProperty)
        End If
        inItem.TextProperty = ScriptProperty
        inItem.MeasureString(inPaper, inViewer)
        Return New SizeF(inItem.Width, inItem.Height)
      End Function

      ''' <summary>
      ''' A text base counts as one line and a nested base reports its own recomputed count; scripts
      ''' are not counted.
      ''' </summary>
      Public Overrides Sub ComputeNumberofLines()
        If mTextItem Is Nothing Then Line = 1 : Exit Sub

        mTextItem.ComputeNumberofLines()
        Line = mTextItem.Line
      End Sub

      Public Overrides Function GetNumberOfLines() As Integer
        If mTextItem Is Nothing Then Return 1

        Return mTextItem.GetNumberOfLines
      End Function

      Public Property Text() As String
        Get
          Return mText
        End Get
        Set(value As String)
          mText = value
        End Set
      End Property

    End Class

    ''' <summary>
    ''' Numerator over denominator with a bar between. The width is the wider of the two, the height
    ''' their sum, and Line the sum of their line counts.
    ''' </summary>
    Private Class cReportDrawEquationFraction
      Inherits cReportDrawEquationBase

      Protected mTop As cReportDrawEquationBase
      Protected mBottom As cReportDrawEquationBase
      Private mWidth As Single, mHeight As Single, mAHeight As Single
      Private mTWidth As Single, mBWidth As Single
      Private LineProperty As sDrawProperties

      ''' <summary>
      ''' inTop over inBottom, placed at (inX, inY); the bar is drawn black.
      ''' </summary>
      Public Sub New(inTop As cReportDrawEquationBase, inBottom As cReportDrawEquationBase, inX As Double, inY As Double)
        MyBase.New(inX, inY)
        mTop = inTop
        mBottom = inBottom
        LineProperty = New sDrawProperties(Color.Black, 1)
      End Sub

      Public Overrides ReadOnly Property Width As Single
        Get
          Return mWidth
        End Get
      End Property

      Public Overrides ReadOnly Property Height As Single
        Get
          Return mHeight
        End Get
      End Property

      Public Overrides Property Location() As Point2S
        Get
          Return MyBase.Location
        End Get
        Set(value As Point2S)
          MyBase.Location = value
        End Set
      End Property

      ''' <summary>
      ''' A top that is already a row is returned as it is. Anything else is wrapped in a new row on
      ''' each read, and that row is not stored back.
      ''' </summary>
      Public Property TopEquation() As cReportDrawEquation
        Get
          Dim mEquation As cReportDrawEquation = TryCast(mTop, cReportDrawEquation)
          If mEquation Is Nothing Then
            Dim mNewEquation As New cReportDrawEquation()
            mNewEquation.Add(mTop)
            Return mNewEquation
          Else
            Return mEquation
          End If
        End Get
        Set(value As cReportDrawEquation)
          mTop = value
        End Set
      End Property

      ''' <summary>
      ''' Same rule as TopEquation, applied to the bottom.
      ''' </summary>
      Public Property BottomEquation() As cReportDrawEquation
        Get
          Dim mEquation As cReportDrawEquation = TryCast(mBottom, cReportDrawEquation)
          If mEquation Is Nothing Then
            Dim mNewEquation As New cReportDrawEquation()
            mNewEquation.Add(mBottom)
            Return mNewEquation
          Else
            Return mEquation
          End If
        End Get
        Set(value As cReportDrawEquation)
          mBottom = value
        End Set
      End Property

      Public Overrides Property TextProperty() As sTextProperties
        Get
          Return MyBase.TextProperty
        End Get
        Set(value As sTextProperties)
          MyBase.TextProperty = value
          ' Top and bottom share the fraction's own style, so they are drawn at the same size as
          ' the fraction.
          mTop.TextProperty = value
          mBottom.TextProperty = value
        End Set
      End Property

      Public Overrides Sub ComputeNumberofLines()
        Line = 0
        mTop.ComputeNumberofLines()
        Line = Line + mTop.Line

        mBottom.ComputeNumberofLines()
        Line = Line + mBottom.Line
      End Sub

      Public Overrides Function GetNumberOfLines() As Integer
        Dim TotalLines As Integer = 0

        TotalLines = TotalLines + mTop.GetNumberOfLines()
        TotalLines = TotalLines + mBottom.GetNumberOfLines()

        Return TotalLines
      End Function
      ''' <summary>
      ''' Measures the top, then the bottom. It keeps both widths for centring and the top height as
      ''' the bar's offset, and rebuilds Line from both parts.
      ''' </summary>
      Public Overrides Sub MeasureString(inPaper As System.Drawing.Graphics, inViewer As cGraphicViewerGDI)
        Line = 0
        mTop.MeasureString(inPaper, inViewer)


        Dim twidth = mTop.Width
        Dim theight As Single = mTop.Height
        Line = Line + mTop.Line

        mBottom.MeasureString(inPaper, inViewer)

        Dim bwidth = mBottom.Width
        Dim bheight As Single = mBottom.Height

        Line = Line + mBottom.Line

        ' IIf evaluates both arguments and returns Object, which is converted back here; it picks
        ' the wider width. Example: a top 6 wide and a bottom 4 wide give 6.
        mWidth = IIf(twidth > bwidth, twidth, bwidth)
        mAHeight = theight
        mHeight = mTop.Height + mBottom.Height

        mTWidth = twidth
        mBWidth = bwidth
      End Sub

      ''' <summary>
      ''' Each part is centred within the fraction width. When the top is wider and has fewer lines
      ''' than the bottom, both parts are shifted by half heights; otherwise the bottom starts the
      ''' top's height past Location.Y. Example: a top 4 wide and a bottom 6 wide put the top at X +
      ''' 1 and the bottom at X.
      ''' </summary>
      Public Overrides Sub Draw2D(inPaper As System.Drawing.Graphics, inViewer As cGraphicViewerGDI)
        Line = 0
        Line = Line + mTop.Line
        Line = Line + mBottom.Line
        If mTWidth > mBWidth Then

          If mTop.Line < mBottom.Line Then
            mTop.Location = New Point2S(Location.X + ((mWidth - mTWidth) / 2), Location.Y - mTop.Height / 2)
          Else
            mTop.Location = New Point2S(Location.X + ((mWidth - mTWidth) / 2), Location.Y)
          End If
          mTop.WorkingLine = mTop.Line
          mTop.Draw2D(inPaper, inViewer)

          If mTop.Line < mBottom.Line Then
            mBottom.Location = New Point2S(Location.X + ((mWidth - mBWidth) / 2), Location.Y - ((mTop.Height + mBottom.Height) / 2))
          Else
            mBottom.Location = New Point2S(Location.X + ((mWidth - mBWidth) / 2), Location.Y + mAHeight)
          End If
          mBottom.WorkingLine = mBottom.Line
          mBottom.Draw2D(inPaper, inViewer)

        Else

          mTop.TextProperty = TextProperty
          mTop.Location = New Point2S(Location.X + ((mWidth - mTWidth) / 2), Location.Y)
          mTop.WorkingLine = mTop.Line
          mTop.Draw2D(inPaper, inViewer)

          mBottom.TextProperty = TextProperty
          mBottom.Location = New Point2S(Location.X, Location.Y + mAHeight)
          mBottom.WorkingLine = mBottom.Line
          mBottom.Draw2D(inPaper, inViewer)

        End If

        mHeight = mTop.Height + mBottom.Height

        If mTop.Line < mBottom.Line Then
          ' The bar is drawn at Location.Y plus the top height, across the full width, with a pen
          ' 0.005 projected units wide converted to device units.
          Dim myY As Double = inViewer.ProjectedToDeviceH(Location.Y + mAHeight)
          Dim TopPointF As PointF = New PointF(inViewer.ProjectedToDeviceW(Location.X), myY)
          Dim BottomPointF As PointF = New PointF(inViewer.ProjectedToDeviceW(Location.X + mWidth), myY)

          Using barPen As New System.Drawing.Pen(System.Drawing.Brushes.Black, inViewer.ProjectedToDeviceW(0.005))
            inPaper.DrawLine(barPen, TopPointF, BottomPointF)
          End Using

        Else
          Dim myY As Double = inViewer.ProjectedToDeviceH(Location.Y + mAHeight)
          Dim TopPointF As PointF = New PointF(inViewer.ProjectedToDeviceW(Location.X), myY)
          Dim BottomPointF As PointF = New PointF(inViewer.ProjectedToDeviceW(Location.X + mWidth), myY)

          Using barPen As New System.Drawing.Pen(System.Drawing.Brushes.Black, inViewer.ProjectedToDeviceW(0.005))
            inPaper.DrawLine(barPen, TopPointF, BottomPointF)
          End Using
        End If
      End Sub

    End Class

#End Region
#End Region
#End Region
#Region " PUBLIC EQUATION Level Interface Variables "

    ' Public Variables
    Public Text As String
    ''' <summary>
    ''' Rotation in degrees. It is applied about RefPoint when drawing and is also used to turn the
    ''' hit-test box.
    ''' </summary>
    Public Angle As Double
    ''' <summary>
    ''' Where the text starts when it is not fitted into Rectangle; drawing translates the paper to
    ''' this point.
    ''' </summary>
    Public RefPoint As New sPoint2D ' LEFT HANDED point
    Public LToR As Boolean ' Direction of Text, left To Right Or Right To Left
    Public MembTag As String ' PRToQC specific variable used To relate To FRAME Element ID Number

    ''' <summary>
    ''' When set, WriteToXML writes it and leaves out the text properties.
    ''' </summary>
    Public DispTag As String
    Public TextProps As sTextProperties
    Public DrawProps As sDrawProperties
    ''' <summary>
    ''' When set, the equation is drawn inside Rectangle instead of rotated at RefPoint, and XML
    ''' gets Rectangle instead of RefPoint.
    ''' </summary>
    Public FitInRect As Boolean
    Public Rectangle As New cRectangle2D(True)
    ''' <summary>
    ''' Shape drawn around the text; None draws no shape.
    ''' </summary>
    Public Outline As BasicShapeTypes
    Public XMLTag As String = "TextBox"

    ' Implemented iGraphicEntity Public Variables
    Public Alive As Boolean = True
    Public Tag As String
    ' to allow copy
    Public Sub CopyCurrentToPrevious(inDX As Double, inDY As Double) Implements iGraphicEntity2D.CopyCurrentToPrevious
      ' Keeps the current text and point as the previous ones and shifts that stored point by the
      ' offset; WriteToXML writes them when Edited is set.
      RefPtPrev = RefPoint
      TextPrev = Me.Text
      RefPtPrev.Move(inDX, inDY)
    End Sub
    Public RefPtPrev As New sPoint2D
    Public TextPrev As String
    ''' <summary>
    ''' Filled by the rotated Draw2D with the box centre in X1 and Y1 and the box size;
    ''' SelectAtPoint tests against it.
    ''' </summary>
    Public DrawnRect As New cRectangle2D(True)

#End Region
#Region " PRIVATE EQUATION Level Interface Variables "

    ' Private Variables
    Private myEdited As Boolean
    ''' <summary>
    ''' Markup produced by the converter at the last parse, exposed through MathXML.
    ''' </summary>
    Private mMathXML As String
    ''' <summary>
    ''' Drawable root; ParseEquation replaces it with a new collection holding the parsed tree.
    ''' </summary>
    Private mEquation As cReportDrawEquationCollection = New cReportDrawEquationCollection

#End Region
#Region " PUBLIC EQUATION Unitwise Interface Methods "

    '****
    ' NEW(s)
    '****
    Public Sub New()
      Me.New(True)
    End Sub

    ''' <summary>
    ''' Sets default styles only. No text is parsed, so the equation stays an empty collection until
    ''' SetParameters or Duplicate parses one.
    ''' </summary>
    Public Sub New(inDoInitialize As Boolean)
      TextProps = New sTextProperties
      DrawProps = New sDrawProperties
    End Sub

    ''' <summary>
    ''' The text is trimmed before it is stored and parsed.
    ''' </summary>
    Public Sub New(ByVal inTxt As String)
      Me.New(True)
      Me.Text = inTxt.Trim()
      ParseEquation(Me.Text)
    End Sub

    Public Sub New(ByVal inTxt As String, ByVal inPt As sPoint2D, ByVal inAngle As Double)
      Me.New(True)
      Me.Text = inTxt.Trim()
      Me.RefPoint = inPt
      ParseEquation(Me.Text)
    End Sub

    Public Sub New(ByVal inTxt As String, ByVal inPt As sPoint2D, ByVal inAngle As Double, ByVal inDispTag As String)
      Me.New(True)
      Me.Text = inTxt.Trim()
      Me.RefPoint = inPt
      Me.Angle = inAngle
      Me.XMLTag = "TextBox"
      Me.DispTag = inDispTag
      ParseEquation(Me.Text)
    End Sub

    ''' <summary>
    ''' Replaces text, position and style, and parses the new text into a fresh drawing tree.
    ''' </summary>
    Public Sub SetParameters(ByVal inTxt As String, ByVal inX As Double,
   ByVal inY As Double,
   ByVal inProp As sTextProperties)
      Me.Text = inTxt.Trim()
      Me.RefPoint.X = inX
      Me.RefPoint.Y = inY
      Me.TextProperties = inProp
      ParseEquation(Me.Text)

    End Sub

    ''' <summary>
    ''' Changes position and style only and keeps the parsed tree, because styles are applied to the
    ''' tree at draw time.
    ''' </summary>
    Public Sub UpdateParameters(ByVal inX As Double,
   ByVal inY As Double,
   ByVal inProp As sTextProperties)
      Me.RefPoint.X = inX
      Me.RefPoint.Y = inY
      Me.TextProperties = inProp
    End Sub

#End Region
#Region " iGraphicEntity interface Unitwise elements "

    '++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++
    ' iGraphicEntity VARIABLES and PROPERTIES
    '++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++

    Public Property DrawProperties() As sDrawProperties _
     Implements iGraphicEntity2D.DrawProperties
      Get
        Return DrawProps
      End Get
      Set(ByVal Value As sDrawProperties)
        DrawProps = Value
      End Set
    End Property

    ''' <summary>
    ''' Applied to the equation at each draw, so a new style needs no re-parse.
    ''' </summary>
    Public Property TextProperties As sTextProperties _
      Implements iGraphicEntity2D.TextProperties
      Get
        Return TextProps
      End Get
      Set(ByVal Value As sTextProperties)
        TextProps = Value
      End Set
    End Property

    Public Property DisplayTag() As String Implements iGraphicEntity2D.DisplayTag
      Get
        Return DispTag
      End Get
      Set(ByVal Value As String)
        DispTag = Value
      End Set
    End Property

    ''' <summary>
    ''' Draw2D skips the box while this is False.
    ''' </summary>
    Public Property IsAlive() As Boolean Implements iGraphicEntity2D.IsAlive
      Get
        Return Alive
      End Get
      Set(ByVal Value As Boolean)
        Alive = Value
      End Set
    End Property

#End Region
#Region " iGraphicEntity2D interface Unitwise elements "

    ''' <summary>
    ''' The interface's Tag is reached through this private member and maps to the public Tag field.
    ''' </summary>
    Private Property EntityTag As String Implements iGraphicEntity2D.Tag
      Get
        Return Tag
      End Get
      Set(ByVal Value As String)
        Tag = Value
      End Set
    End Property

    '++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++
    ' iGraphicEntity2D VARIABLES and PROPERTIES
    '++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++

    Public Property Edited() As Boolean Implements iGraphicEntity2D.Edited
      Get
        Return myEdited
      End Get
      Set(ByVal Value As Boolean)
        myEdited = Value
      End Set
    End Property

    Public Property ArrowEnd() As sArrowHead Implements iGraphicEntity2D.ArrowEnd
      Get

      End Get
      Set(ByVal Value As sArrowHead)

      End Set
    End Property

    Public Property ArrowStart() As sArrowHead Implements iGraphicEntity2D.ArrowStart
      Get

      End Get
      Set(ByVal Value As sArrowHead)

      End Set
    End Property

#End Region
#Region " PUBLIC EQUATION Public Properties "

#Region " XXXX - PUBLIC EQUATION XXXX "

    <Browsable(False)>
    ReadOnly Property MathXML As String
      Get
        Return mMathXML
      End Get
    End Property

    ''' <summary>
    ''' Line of the root collection, set by ComputeNumberofLines at parse time.
    ''' </summary>
    <Browsable(False)>
    ReadOnly Property NumberofLines As Integer
      Get
        Return mEquation.Line
      End Get
    End Property

    ''' <summary>
    ''' Height of the root collection as left by its last Draw2D; it is zero before the first draw.
    ''' </summary>
    <Browsable(False)>
    ReadOnly Property Height As Double
      Get
        Return mEquation.Height
      End Get
    End Property

    ''' <summary>
    ''' Writes the shared ratio, so changing it on one box changes script size for every box. Items
    ''' pick it up the next time their TextProperty is set.
    ''' </summary>
    Public Property ScriptSizeRatio() As Double
      Get
        Return cReportDrawEquationBase.ScriptSizeRatio
      End Get
      Set(ByVal Value As Double)
        cReportDrawEquationBase.ScriptSizeRatio = Value
      End Set
    End Property

    Public Property SuperScriptPosition As Double
      Get
        Return cReportDrawEquationBase.SuperScriptPosition
      End Get
      Set(ByVal value As Double)
        cReportDrawEquationBase.SuperScriptPosition = value
      End Set
    End Property

    Public Property SubScriptPosition As Double
      Get
        Return cReportDrawEquationBase.SubScriptPosition
      End Get
      Set(value As Double)
        cReportDrawEquationBase.SubScriptPosition = value
      End Set
    End Property

#End Region
#End Region
#Region " PUBLIC EQUATION Public Methods "

    ''' <summary>
    ''' Draws nothing for an empty or dead box. Otherwise the equation is drawn either inside
    ''' Rectangle, or in a frame moved to RefPoint and turned by the angle; the rotated path also
    ''' records DrawnRect for hit testing.
    ''' </summary>
    Public Sub Draw2D(ByVal inPaper As System.Drawing.Graphics,
    ByVal inViewer As cGraphicViewerGDI) _
    Implements iGraphicEntity2D.Draw2D
      With Me

        ' if NOT killed or blank 
        If Not Text = "" And Alive Then

          If FitInRect Then
            Dim fact As Double = 1.0
            DrawTextInRectangle(inPaper, inViewer, Text, TextProps, Rectangle, fact)

          Else
            ' words in the range 100 to 280 degrees are turned by 180 so they read upright
            Dim myTemp As Double = Int(Me.Angle)
            Dim myRotateByHowMuch As Double
            ' Example: an angle of 200.7 truncates to 200, lies in the range, and is drawn turned
            ' by 20.7.
            If myTemp >= 100 AndAlso myTemp <= 280 Then
              myRotateByHowMuch = Me.Angle - 180
            Else
              myRotateByHowMuch = Me.Angle
            End If

            ' NOTE: a matrix is applied to whatever is sent to the paper object.  This includes
            'rotate the paper object in the negative angle
            'move the rotated paper object to the startPoint of the text

            Dim startPoint As PointF = inViewer.ProjectedToDevice(Me.RefPoint)
            Dim mMatrix As New Drawing2D.Matrix()
            ' Translate is followed by Rotate in the default prepend order, so points are turned
            ' about the origin first and then moved to startPoint.
            mMatrix.Translate(startPoint.X, startPoint.Y)
            mMatrix.Rotate(-myRotateByHowMuch)
            ' This goes on top of the paper's own transform (a printer moves the page to its margin).
            Dim iPaperState As System.Drawing.Drawing2D.GraphicsState = inPaper.Save()
            inPaper.MultiplyTransform(mMatrix)

            ' update ctrTxt for allcaps
            Dim ctrTxt As String = Me.Text
            If Me.TextProps.AllCaps = True Then
              ctrTxt = ctrTxt.ToUpper
            End If
            ' Measure the Text width <irrespective of all caps>
            Dim drawPen = TextProps.GetPen
            Dim drawBrush = TextProps.GetBrush
            Dim drawFont = TextProps.GetFont
            ' The box size comes from the raw text plus two "X" characters in the text property's
            ' font, not from the equation's laid-out size. It feeds only the outline and
            ' DrawnRect.
            Dim measuredSz As SizeF = inPaper.MeasureString(ctrTxt & "XX", drawFont)

            ' The startpoint for the text is the matrix translated startpoint
            Dim achorPoint = New PointF()

            ctrTxt = " " & ctrTxt
            ' The equation is drawn at its own Location inside the rotated frame. This path does
            ' not set Location, so it keeps the value from the last fitted draw, or (0, 0) for a
            ' new collection.
            mEquation.TextProperty = TextProps
            mEquation.Draw2D(inPaper, inViewer)
            ' draw the outline <in rotated frame>
            If Me.Outline <> BasicShapeTypes.None Then
              ' The box grows by a tenth of the width and a tenth of the height, while its corner
              ' moves back by half a tenth of the width and of the height. Example: a 200 by 20
              ' measure gives a box 220 by 22 starting at (-10, -1).
              Dim laW As Double = measuredSz.Width / 10
              Dim laH As Double = measuredSz.Height / 10
              achorPoint.X -= laW / 2
              achorPoint.Y -= laH / 2
              measuredSz.Width += laW
              measuredSz.Height += laH

              ' set pen for outline properties
              drawPen.Dispose()
              drawPen = Rectangle.DrawProps.GetPen()
              Select Case Me.Outline
                Case BasicShapeTypes.None

                Case BasicShapeTypes.Rectangle
                  inPaper.DrawRectangle(drawPen, achorPoint.X, achorPoint.Y, measuredSz.Width, measuredSz.Height)
                Case BasicShapeTypes.Ellipse
                  Dim ellipseRect = New RectangleF(achorPoint, measuredSz)
                  inPaper.DrawEllipse(drawPen, ellipseRect)
                Case BasicShapeTypes.Triangle
                  inPaper.DrawRectangle(drawPen, achorPoint.X, achorPoint.Y, measuredSz.Width, measuredSz.Height)
              End Select
            End If

            ' The centre of the box in the rotated frame is turned by the same angle, moved by
            ' startPoint and converted to projected units; DrawnRect stores this centre in X1 and
            ' Y1.
            Dim cmPoint As New sPoint2D()
            cmPoint.X = achorPoint.X + measuredSz.Width / 2
            cmPoint.Y = achorPoint.Y + measuredSz.Height / 2
            ' put the angle of the text in it
            cmPoint.Rotate(myRotateByHowMuch)
            ' but add the start point so all in absolute coords
            cmPoint.Move(startPoint.X, startPoint.Y)
            ' but convert from device to projected
            cmPoint.X = inViewer.DeviceToProjectedX(cmPoint.X)
            cmPoint.Y = inViewer.DeviceToProjectedY(cmPoint.Y)

            With DrawnRect
              .X1 = cmPoint.X
              .Y1 = cmPoint.Y
              .Width = inViewer.DeviceToProjectedW(measuredSz.Width)
              .Height = inViewer.DeviceToProjectedH(measuredSz.Height)
            End With

            ' restore the paper's own transformation
            inPaper.Restore(iPaperState)
            drawPen.Dispose()
            drawBrush.Dispose()
            drawFont.Dispose()
          End If
        End If
      End With
    End Sub

#Region " Draw2D - Nested Functions "

    ''' <summary>
    ''' Draws the equation with its corner at the rectangle's X1, Y1. A rectangle outline is drawn
    ''' before the equation so it lies underneath, while other outline shapes are drawn by the same
    ''' Rectangle afterwards. Drawing errors are swallowed, and the font and brush made here are
    ''' disposed at the end.
    ''' </summary>
    Private Sub DrawTextInRectangle(ByVal inPaper As System.Drawing.Graphics, _
   ByVal inViewer As cGraphicViewerGDI, _
   ByVal inText As String, _
   ByVal inTProps As sTextProperties, _
   ByVal inRect As cRectangle2D, _
   ByVal inFact As Double)

      Dim textBrush As Brush
      Dim sFormat As StringFormat
      Dim sFontSyle As FontStyle

      'Create the font object.

      Dim textFont As Font = inTProps.GetFont(inFact)
      ' Later checks override earlier ones: bold with underline ends as underline only, while bold
      ' with italic combines.
      sFontSyle = FontStyle.Regular

      If inTProps.Bold Then
        sFontSyle = FontStyle.Bold
      End If

      If inTProps.Italic Then
        sFontSyle = FontStyle.Italic
      End If

      If inTProps.Underline Then
        sFontSyle = FontStyle.Underline
      End If

      If inTProps.Bold And inTProps.Italic Then
        sFontSyle = FontStyle.Bold Or FontStyle.Italic
      End If

      If inTProps.Bold And inTProps.Italic And inTProps.Underline Then
        sFontSyle = FontStyle.Bold Or FontStyle.Italic Or FontStyle.Underline
      End If

      If inTProps.Italic And inTProps.Underline Then
        sFontSyle = FontStyle.Italic Or FontStyle.Underline
      End If

      'Set the bounds of the rectangle.
      Dim myRect As RectangleF = inViewer.DeviceRectFromRect2D(inRect)

      'Create the brush object for drawing text.
      textBrush = New SolidBrush(inTProps.Color)
      'Format the text.
      sFormat = New StringFormat()

      ' assign tabbing here more specifically
      If inTProps.TabWidths IsNot Nothing Then
        ' Tab stops start at TabWidths(1), and UpperBound - 1 sizes the array so element i takes
        ' TabWidths(i + 1). Example: TabWidths(0 To 3) gives three stops, taken from elements 1 to
        ' 3.
        Dim mTabWidth As Integer = inTProps.TabWidths.GetUpperBound(0) - 1
        Dim mSngTab(mTabWidth) As Single
        For i = 0 To mTabWidth
          mSngTab(i) = inTProps.TabWidths(i + 1)
        Next i
        sFormat.SetTabStops(inTProps.FirstTab, mSngTab)
      End If


      ' An unknown vertical alignment falls back to centre, and an unknown horizontal one below
      ' falls back to near.
      Select Case inTProps.VAlign
        Case VerAlignTypes.VA_Center
          sFormat.LineAlignment = StringAlignment.Center
        Case VerAlignTypes.VA_Top
          sFormat.LineAlignment = StringAlignment.Near
        Case VerAlignTypes.VA_Bottom
          sFormat.LineAlignment = StringAlignment.Far
        Case Else
          sFormat.LineAlignment = StringAlignment.Center
      End Select

      Select Case inTProps.HAlign
        Case HorAlignTypes.HA_Center
          sFormat.Alignment = StringAlignment.Center
        Case HorAlignTypes.HA_Left
          sFormat.Alignment = StringAlignment.Near
        Case HorAlignTypes.HA_Right
          sFormat.Alignment = StringAlignment.Far
        Case Else
          sFormat.Alignment = StringAlignment.Near
      End Select

      'Draw the text onto the paper Object, using the specified format.

      ' don't force the text for all caps text in ctrTxt
      Dim ctrTxt As String = inText
      If inTProps.AllCaps = True Then
        ctrTxt = ctrTxt.ToUpper
      End If

      Try
        Select Case Me.Outline
          Case BasicShapeTypes.Rectangle
            Me.Rectangle.Draw2D(inPaper, inViewer)
        End Select

        mEquation.TextProperty = TextProps
        ' The fitted equation starts at the rectangle's first corner; this also sets the Location
        ' that the rotated path will reuse.
        mEquation.Location = New Point2S(Rectangle.X1, Rectangle.Y1)
        mEquation.Draw2D(inPaper, inViewer)
        If Me.Outline <> BasicShapeTypes.None AndAlso Me.Outline <> BasicShapeTypes.Rectangle Then Me.Rectangle.Draw2D(inPaper, inViewer)

      Catch ex As Exception

      End Try

      ' Release the resources of the font object and the Brush objects.
      textBrush.Dispose()
      textFont.Dispose()

    End Sub

#End Region

    ''' <summary>
    ''' Moves the rectangle and the reference point; DrawnRect stays where it was until the next
    ''' rotated draw.
    ''' </summary>
    Public Sub Move(ByVal inDx As Double, ByVal inDy As Double) _
     Implements iGraphicEntity2D.Move
      Me.Rectangle.Move(inDx, inDy)
      Me.RefPoint.Move(inDx, inDy)

    End Sub

    ''' <summary>
    ''' The text goes through the converter into markup, the markup through the parser into a tree,
    ''' and the tree into a new root collection. Line counts and bracket heights are computed here,
    ''' so NumberofLines is ready before any draw. Example: empty text yields an empty math element
    ''' and a root holding one empty row.
    ''' </summary>
    Private Sub ParseEquation(inText As String)

      Dim converter As cReportEquationConverter = New cReportEquationConverter(inText)
      mMathXML = converter.XML

      mEquation = New cReportDrawEquationCollection

      Dim parser As cReportEquationParser = New cReportEquationParser(mMathXML)

      mEquation.Add(parser.Equation)
      mEquation.ComputeNumberofLines()
      mEquation.ComputeParenthesisHeight()

    End Sub

    ''' <summary>
    ''' Copies every field, duplicating the points and rectangles through their own Duplicate. It
    ''' then parses the copied text, so the copy gets its own drawing tree instead of sharing this
    ''' one.
    ''' </summary>
    Public Function Duplicate() As cEquationBox
      Dim outbox As New cEquationBox()

      With outbox
        .Text = Me.Text
        .Angle = Me.Angle
        .RefPoint = Me.RefPoint.Duplicate
        .LToR = Me.LToR
        .MembTag = Me.MembTag
        .DispTag = Me.DispTag
        .TextProps = Me.TextProps
        .DrawProps = Me.DrawProps
        .FitInRect = Me.FitInRect
        .Rectangle = Me.Rectangle.Duplicate
        .Outline = Me.Outline
        .XMLTag = Me.XMLTag
        .Alive = Me.Alive
        .Tag = Me.Tag
        .RefPtPrev = Me.RefPtPrev.Duplicate
        .TextPrev = Me.TextPrev
        .DrawnRect = Me.DrawnRect.Duplicate
        .myEdited = Me.myEdited
        If Not String.IsNullOrEmpty(.Text) Then .ParseEquation(.Text)
      End With

      Return outbox
    End Function


    Public Function GetBounds() As sBounds2D Implements iGraphicEntity2D.GetBounds
      Return Nothing
    End Function

    ''' <summary>
    ''' Returns PartailMatch only when xApp.CompareObjectsMatch accepts both reference points and
    ''' the texts are equal; a failed cast or any other error leaves None.
    ''' </summary>
    Public Function CompareTo(ByVal obj As Object) As Integer _
     Implements System.IComparable.CompareTo
      Dim output As ObjectCompareResults = ObjectCompareResults.None
      Try
        Dim objIn As cEquationBox = CType(obj, cEquationBox)
        If xApp.CompareObjectsMatch(Me.RefPoint, objIn.RefPoint, False) Then
          ' points match, so likely copy of one in viewers
          If Me.Text = objIn.Text Then
            ' Point2D and Text match
            output = ObjectCompareResults.PartailMatch
          End If
        End If
      Catch ex As Exception

      End Try
      Return output
    End Function

    Public Sub ReadFromXML(ByRef inFile As cXMLFile, ByVal inEndTag As String) Implements Common.iXMLDataFile.ReadFromXML, iGraphicEntity2D.ReadFromXML

    End Sub

    ''' <summary>
    ''' Adds to Angle only and leaves position unchanged, so the turn happens about RefPoint at draw
    ''' time.
    ''' </summary>
    Public Sub Rotate(ByVal inAngle As Double) Implements iGraphicEntity2D.Rotate
      Me.Angle += inAngle
    End Sub
    Public Sub Rotate(ByVal inCX As Double, ByVal inCY As Double) Implements iGraphicEntity2D.Rotate
    End Sub

    ''' <summary>
    ''' Scales positions only; Angle and font size stay as they are.
    ''' </summary>
    Public Sub Scale(ByVal inDx As Double, ByVal inDy As Double) _
     Implements iGraphicEntity2D.Scale
      Me.Rectangle.Scale(inDx, inDy)
      ' this is the reference point
      Me.RefPoint.Scale(inDx, inDy)

    End Sub

    Public Sub ScaleToFitInRectangle(ByVal inRect As cRectangle2D,
                                     ByVal inKeepAspect As Boolean) _
     Implements iGraphicEntity2D.ScaleToFitInRectangle
    End Sub

    ''' <summary>
    ''' DrawnRect holds the box centre, so the polygon is built centred on the origin, turned by the
    ''' negative angle and moved to that centre.
    ''' </summary>
    Public Function SelectAtPoint(ByVal inX As Double,
   ByVal inY As Double) As Boolean Implements iGraphicEntity2D.SelectAtPoint
      ' Create Polygon from present rectangle param
      Dim xmin As Double, ymin As Double, wid As Double, hei As Double
      With Me.DrawnRect
        wid = .Width
        hei = .Height

        xmin = .X1
        ymin = .Y1
      End With

      Dim myPG As New cPolygon2D(New cRectangle2D(-wid / 2, -hei / 2, wid, hei))
      myPG.Rotate(-Me.Angle)
      myPG.Move(xmin, ymin)
      If myPG.SelectAtPoint(inX, inY) = True Then
        Return True
      Else
        Return False
      End If
    End Function

    ''' <summary>
    ''' Only the reference point is tested, so a box counts as inside when its start point is.
    ''' </summary>
    Public Function SelectInRectangle(ByVal inRect As cRectangle2D) _
     As Boolean Implements iGraphicEntity2D.SelectInRectangle
      Return Me.RefPoint.SelectInRectangle(inRect)
    End Function

    Public Sub UpdateBounds(ByRef inBound As sBounds2D) Implements iGraphicEntity2D.UpdateBounds
      ' Bounds are extended only when both coordinates are non-zero; a point on either axis adds
      ' nothing.
      If Me.RefPoint.X <> 0 And Me.RefPoint.Y <> 0 Then
        Me.RefPoint.UpdateBounds(inBound)
        inBound.Update(Me.TextProps.GetTextBounds(Me.RefPoint, Me.Text,
   Me.Angle))
      End If
    End Sub

    ''' <summary>
    ''' Writes only what differs from defaults: the caption when present, then the rectangle when
    ''' fitted or else the reference point. Text properties follow only when there is no display
    ''' tag, the angle only when non-zero, and the outline only when set. The previous caption and
    ''' point are written only when Edited.
    ''' </summary>
    Public Sub WriteToXML(ByRef inFile As cXMLFile,
                          ByVal inTabs As Integer) Implements Common.iXMLDataFile.WriteToXML, iGraphicEntity2D.WriteToXML
      ' Properties
      '   TextID String
      '   Label1 String
      '   Label2 String
      '   Angle Double
      '   RefPoint 2DPoint
      '   LToR Boolean
      '   MembID - N/A

      ' xmlTag fits the legacy schema for printing:
      ' existing xmlTag of Box was already written to legacy file as TextBox

      If Me.XMLTag = "" Then
        ' An empty tag falls back to TextBox, so the node always has a name.
        Me.XMLTag = "TextBox"
      End If
      inFile.WriteNodeStart(Me.XMLTag, inTabs)

      ' Text Content
      If Not Me.Text = "" Then inFile.WriteValueLine("Caption",
   Me.Text, inTabs + 1)

      ' Position
      If Me.FitInRect = True Then
        inFile.WriteValueLine("FitInRect", Me.FitInRect.ToString(), inTabs + 1)
        Me.Rectangle.WriteAttributesToXML(inFile, inTabs + 1, "Rectangle")
      Else
        Me.RefPoint.WriteAttributesToXML(inFile, inTabs + 1, "RefPoint")
      End If

      If Not Me.DispTag = "" Then inFile.WriteValueLine("DispTag",
   Me.DispTag, inTabs + 1)

      ' Write TextProperties to XML
      If DispTag = "" Then
        Me.TextProps.XMLTag = "TextProperties"
        Me.TextProps.WriteToXML(inFile, inTabs + 1)
      End If
      If Not Me.Angle = 0 Then
        inFile.WriteValueLine("Angle", xApp.DblToStr(Me.Angle),
   inTabs + 1)
      End If
      If Not Me.Outline = BasicShapeTypes.None Then
        inFile.WriteValueLine("OutlineStyle", Me.Outline.ToString(), inTabs + 1)
      End If


      If Me.Edited Then
        inFile.WriteValueLine("Edited", Me.Edited.ToString(), inTabs + 1)
        inFile.WriteValueLine("CaptionPrev", Me.TextPrev, inTabs + 1)
        Me.RefPtPrev.WriteAttributesToXML(inFile, inTabs + 1, "RefPointPrev")
      End If

      inFile.WriteNodeEnd(Me.XMLTag, inTabs)
    End Sub

    Public Function ReadFromGraphicFile(inGRF As cGraphicFileReader) As FunctionResponse _
    Implements iGraphicEntity2D.ReadFromGraphicFile
      Return FunctionResponse.None
    End Function
    Public Function WriteToGraphicFile(inGRF As cGraphicFileWriter) As FunctionResponse _
    Implements iGraphicEntity2D.WriteToGraphicFile
      Return FunctionResponse.None
    End Function

#End Region
#Region " iGraphicEntity Interface Public Methods Unitwise"

    ''' <summary>
    ''' Rotate changes only Angle, so the box is turned by the line's angle and shifted by the
    ''' line's first point, not turned about that point.
    ''' </summary>
    Public Sub AlignFromOriginToLine(ByVal inLine As cLine2D) Implements iGraphicEntity2D.AlignFromOriginToLine
      ' Align via rotation
      Rotate(-inLine.AngleDeg)
      ' then move to point1
      Move(inLine.Pt1.X, inLine.Pt1.Y)

    End Sub

    ''' <summary>
    ''' Undoes AlignFromOriginToLine by reversing both the shift and the angle change.
    ''' </summary>
    Public Sub AlignFromLineToOrigin(ByVal inRefLine As cLine2D) Implements iGraphicEntity2D.AlignFromLineToOrigin
      ' move to origin1
      Move(-inRefLine.Pt1.X, -inRefLine.Pt1.Y)
      ' then rotate
      Rotate(inRefLine.AngleDeg)

    End Sub

#End Region
#Region " iEntity Interface BoundingBox and Clip Methods (Empty) "

    Public Sub Clip(ByVal inBounds As sBounds2D,
   ByVal inRetain As ClipReturnTypes) Implements iGraphicEntity2D.Clip
      ' No clip for ShapeTo Shape
    End Sub

    Public Sub Clip(ByVal inPg As cPolygon2D,
   ByVal inRetain As ClipReturnTypes) Implements iGraphicEntity2D.Clip
      ' No clip for ShapeTo Shape
    End Sub

    Public Sub Clip(ByVal inRect As cRectangle2D,
   ByVal inRetain As ClipReturnTypes) Implements iGraphicEntity2D.Clip
      ' No clip for ShapeTo Shape
    End Sub

#End Region
#Region " iEntity Interface Public Functions (rare)"

    ''' <summary>
    ''' Reports the text-box entity type, the same kind that XMLTag's default names.
    ''' </summary>
    Public Function EntityType() _
     As String Implements iGraphicEntity2D.EntityType
      Return (GrEntityTypes.sTextBox.ToString)
    End Function

    Public Sub FlipAboutAxis(ByVal inAxis As FlipAxisTypes) _
     Implements iGraphicEntity2D.FlipAboutAxis
    End Sub

    Public Sub FlipAboutLine(ByVal inLine As cLine2D) _
     Implements iGraphicEntity2D.FlipAboutLine
    End Sub

#End Region

  End Class
End Namespace
