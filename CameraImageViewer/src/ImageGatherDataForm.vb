''' <summary>
''' Dialog that collects the start, finish and step size, in inches, for a focus sweep. Load copies
''' the public fields into the text boxes, so any values set before the dialog is shown become its
''' defaults. OK parses and checks the start, then the finish, then the step size, and each stage
''' runs only when the earlier ones passed. A failure marks its box through ErrorProvider1 and keeps
''' the dialog open. A fully valid entry sets DialogResult OK and closes, leaving the parsed values
''' in the fields.
''' </summary>
Public Class ImageGatherDataForm

    ''' <summary>
    ''' The defaults give a sweep from 60 to 80 inches in 0.25 inch steps, which is 80 steps. Each
    ''' successful parse overwrites its field, even when a later check fails.
    ''' </summary>
    Public m_dStartFocusPositionInInches As Double = 60.0
    Public m_dFinishFocusPositionInInches As Double = 80.0
    Public m_dFocusStepSizeInInches As Double = 0.25

    Private Sub ImageGatherDataForm_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        txtStartFocusInInch.Text = Convert.ToString(m_dStartFocusPositionInInches)
        txtFinishFocusInInch.Text = Convert.ToString(m_dFinishFocusPositionInInches)
        txtStepSizeInInch.Text = Convert.ToString(m_dFocusStepSizeInInches)
    End Sub

    ''' <summary>
    ''' nResult stays 0 only while every check passes. The negative codes are grouped by field (-1
    ''' and below for start, -10 for finish, -20 for step), but only zero versus nonzero is acted
    ''' on.
    ''' </summary>
    Private Sub btnOK_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnOK.Click
        Dim nResult As Integer = 0
        Dim nStepCount As UInteger
        ' Clears the marks left by an earlier failed OK.
        ErrorProvider1.Clear()
        Try
            m_dStartFocusPositionInInches = Convert.ToDouble(txtStartFocusInInch.Text)
        Catch ex As Exception
            ' When parsing fails, the field keeps its previous value, and the range check below
            ' still runs on that value.
            nResult = -1
            ErrorProvider1.SetError(txtStartFocusInInch, "Invalid numeric data")
        End Try

        If m_dStartFocusPositionInInches < 30.0 Then
            nResult = -2
            ErrorProvider1.SetError(txtStartFocusInInch, "Start position must be greater than 30 inches.")
        End If

        If nResult = 0 Then
            Try
                m_dFinishFocusPositionInInches = Convert.ToDouble(txtFinishFocusInInch.Text)
            Catch ex1 As Exception
                nResult = -10
                ErrorProvider1.SetError(txtFinishFocusInInch, "Invalid numeric data")
            End Try

            ' Both finish checks run. If both fail, the later message replaces the first one on
            ' the same box.
            If m_dFinishFocusPositionInInches <= m_dStartFocusPositionInInches Then
                nResult = -11
                ErrorProvider1.SetError(txtFinishFocusInInch, "Finish position must be greater than Start.")
            End If

            If m_dFinishFocusPositionInInches > 125.0 Then
                nResult = -12
                ErrorProvider1.SetError(txtFinishFocusInInch, "Finish position must be less than 125 inches.")
            End If

            If nResult = 0 Then
                Try
                    m_dFocusStepSizeInInches = Convert.ToDouble(txtStepSizeInInch.Text)
                Catch ex2 As Exception
                    nResult = -20
                    ErrorProvider1.SetError(txtStepSizeInInch, "Invalid numeric data")
                End Try
                If m_dFocusStepSizeInInches <= 0.05 Then
                    nResult = -21
                    ErrorProvider1.SetError(txtStepSizeInInch, "Step size must be greater than 0.05 inches.")
                End If

                If nResult = 0 Then
                    ' Counts intervals, rounded to the nearest whole number by Convert.ToUInt32.
                    ' For example, 20 / 0.25 = 80, and 1 / 0.75 = 1.33 rounds to 1, which fails
                    ' below. Finish greater than start keeps the quotient positive. A span of at
                    ' most 95 inches divided by a step above 0.05 stays below 1900.
                    nStepCount = Convert.ToUInt32((m_dFinishFocusPositionInInches - m_dStartFocusPositionInInches) / m_dFocusStepSizeInInches)

                    If nStepCount < 2 Then
                        nResult = -22
                        ErrorProvider1.SetError(txtStepSizeInInch, "Step size provides less than two data points.")
                    End If

                    If nStepCount > 150 Then
                        nResult = -23
                        ErrorProvider1.SetError(txtStepSizeInInch, "Step size provides greater than 150 data points.")
                    End If
                End If
            End If
        End If

        ' Any nonzero code leaves the dialog open so the marked boxes can be corrected.
        If nResult = 0 Then
            DialogResult = Windows.Forms.DialogResult.OK
            Close()
        End If

    End Sub
End Class
