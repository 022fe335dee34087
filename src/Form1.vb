Imports Microsoft.DirectX

''' <summary>
''' Does all its work in Load and then closes, which ends the program because shutdown follows the
''' main form closing. Results and errors go to files in the program folder.
''' </summary>
Public Class Form1

    ''' <summary>
    ''' Element 0 is the program path, so the colours or "readlist" start at index 1.
    ''' </summary>
    Dim Args() As String = Environment.GetCommandLineArgs ' Get command line args
    Dim _Color As Color = Nothing ' Has the color
    Dim DoNotUseLerp As Boolean = False
    Dim ColorsList As New Generic.List(Of Color) ' List of loaded colors
    Dim FixedColorsList As New Generic.List(Of String) ' List of lerp colors

    ''' <summary>
    ''' Loads app
    ''' </summary>
    Private Sub Form1_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            Me.Hide() ' Hide window

            ' Should not use lerp?
            If Args.Length >= 3 AndAlso Args(1).ToLower = "readlist" Then
                ' The text converts implicitly to Boolean, so "True", "False" or a number work;
                ' any other text throws and ends in ERROR.clr.
                DoNotUseLerp = Args(2)
            End If

            ' First check if list is passed
            Try
                ' Exit Sub is part of the single-line If, so it runs only for "readlist". With no
                ' arguments the index error is swallowed here and raised again further down.
                If Args(1).ToLower = "readlist" Then ReadColorsFromList(DoNotUseLerp) : Exit Sub
            Catch ex As Exception
            End Try

            ' Delete old colors file
            If My.Computer.FileSystem.FileExists(System.AppDomain.CurrentDomain.BaseDirectory & "color.clr") = True Then
                ' A failure here is ignored; the writer below opens with append set to False, so
                ' color.clr is replaced anyway.
                Try
                    My.Computer.FileSystem.RenameFile(System.AppDomain.CurrentDomain.BaseDirectory & "color.clr", "color_2.clr")
                    My.Computer.FileSystem.DeleteFile(System.AppDomain.CurrentDomain.BaseDirectory & "color_2.clr")
                Catch ex As Exception
                End Try
            End If

            ' Lerp, and return color in HTML
            Dim FirstColor As Color = System.Drawing.ColorTranslator.FromHtml(Args(1))
            ' A bad colour code throws into the Catch. The blend at 0.5 takes each channel's
            ' midpoint, so #000000 and #FFFFFF give a mid grey.
            Dim SecondColor As Color = System.Drawing.ColorTranslator.FromHtml(Args(2))

            ' Get the resulting LERP color
            _Color = Direct3D.ColorOperator.Lerp(FirstColor, SecondColor, 0.5)

            ' Set background to final color
            BackColor = _Color

            ' Save the resulting color - for returning back to cmd
            Dim wText As New IO.StreamWriter(System.AppDomain.CurrentDomain.BaseDirectory & "color.clr", False)
            wText.Write(ColorTranslator.ToHtml(_Color))
            wText.Close()

            ' Close window
            Me.Close()

        Catch ex As Exception
            ' Writes to file on error
            Dim wText As New IO.StreamWriter(System.AppDomain.CurrentDomain.BaseDirectory & "ERROR.clr", False)
            wText.Write(ex.Message)
            wText.Close()
            Me.Close()
        End Try

    End Sub

    Private Sub ReadColorsFromList(ByVal DoNotUseLerp As Boolean)

        ' If colorslist_i.clr does not exist
        If My.Computer.FileSystem.FileExists(System.AppDomain.CurrentDomain.BaseDirectory & "colorslist_i.clr") = False Then
            ' Close does not leave this method, so the error file below is still written.
            Me.Close()

            ' Saves error to file
            Dim wText As New IO.StreamWriter(System.AppDomain.CurrentDomain.BaseDirectory & "ERROR.clr", False)
            wText.Write("ERROR")
            wText.Close()
            Exit Sub
        End If

        ' Reads colors from file
        Try
            ' Reads in each color
            Dim reader As New IO.StreamReader(System.AppDomain.CurrentDomain.BaseDirectory & "colorslist_i.clr")

            Do Until reader.EndOfStream = True
                Try

                    ' Read line and add color
                    Dim line As String = reader.ReadLine

                    ColorsList.Add(System.Drawing.ColorTranslator.FromHtml(line.ToUpper))
                Catch ex As Exception
                    reader.Close()
                    Dim wErrText As New IO.StreamWriter(System.AppDomain.CurrentDomain.BaseDirectory & "ERROR.clr", False)
                    wErrText.Write("ERROR")
                    wErrText.Close()
                    Me.Close()
                    Exit Sub
                End Try
            Loop
            reader.Close()

            ' Begin lerping colors
            For i = 0 To ColorsList.Count - 1 Step 2

                Dim FirstColor As Color = Nothing
                Dim SecondColor As Color = Nothing
                Dim ResultColor As Color = Nothing

                ' Get values
                FirstColor = ColorsList.Item(i)
                ' An odd number of colours makes this index fail; the outer Catch writes ERROR.clr
                ' and leaves the old colorslist.clr as it was.
                SecondColor = ColorsList.Item(i + 1)

                ' Get the resulting LERP color
                If DoNotUseLerp = False Then
                    ResultColor = Direct3D.ColorOperator.Lerp(FirstColor, SecondColor, 0.5)

                    ' On true, if wanna use multiply
                ElseIf DoNotUseLerp = True Then
                    ' With m as the channel midpoint from 0 to 1, this is (2m · m) · 1.5 = 3m², so
                    ' 0.5 gives 0.75.
                    ResultColor = Direct3D.ColorOperator.Scale(Direct3D.ColorOperator.Modulate(Direct3D.ColorOperator.Scale(Direct3D.ColorOperator.Lerp(FirstColor, SecondColor, 0.5), 2.0F), Direct3D.ColorOperator.Lerp(FirstColor, SecondColor, 0.5)), 1.5)
                End If

                ' Add results
                FixedColorsList.Add(System.Drawing.ColorTranslator.ToHtml(ResultColor))

            Next

            ' Delete old colorslist.clr file
            If My.Computer.FileSystem.FileExists(System.AppDomain.CurrentDomain.BaseDirectory & "colorslist.clr") = True Then
                Try
                    My.Computer.FileSystem.RenameFile(System.AppDomain.CurrentDomain.BaseDirectory & "colorslist.clr", "colorslist_2.clr")
                    My.Computer.FileSystem.DeleteFile(System.AppDomain.CurrentDomain.BaseDirectory & "colorslist_2.clr")
                Catch ex As Exception
                End Try
            End If

            ' Write new file with fixed colours
            Dim wText As New IO.StreamWriter(System.AppDomain.CurrentDomain.BaseDirectory & "colorslist.clr", False)
            For Each Line As String In FixedColorsList
                wText.WriteLine(Line)
            Next
            wText.Close()

            ' Close window
            Me.Close()

        Catch ex As Exception
            ' Writes to file on error
            Dim wText As New IO.StreamWriter(System.AppDomain.CurrentDomain.BaseDirectory & "ERROR.clr", False)
            wText.Write(ex.Message)
            wText.Close()
            Me.Close()
        End Try

    End Sub

End Class
