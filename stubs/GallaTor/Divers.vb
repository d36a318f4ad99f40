' Stand-in for the maker's GallaTor helpers: today's date, number formatting extensions and the
' user messages, which go to the console (standard error, answers read from standard input).
Imports System.Globalization
Imports System.Runtime.CompilerServices

Namespace GallaTor.TimeDateHelpers

    Public NotInheritable Class DateOnlyHelper

        Private Sub New()
        End Sub

        Public Shared ReadOnly Property Now As DateOnly
            Get
                Return DateOnly.FromDateTime(DateTime.Now)
            End Get
        End Property

    End Class

End Namespace

Namespace GallaTor.Extensions

    Public Module DecimalExtensions

        <Extension>
        Public Function ToNumberString(value As Decimal, decimals As Integer) As String
            Return value.ToString("N" & decimals, CultureInfo.CurrentCulture)
        End Function

        <Extension>
        Public Function ToCurrencyString(value As Decimal, decimals As Integer) As String
            Return value.ToString("N" & decimals, CultureInfo.CurrentCulture) & " €"
        End Function

        ''' <summary>
        ''' A rate held as a fraction, printed as a percentage (0.055 gives 5.50 %).
        ''' </summary>
        <Extension>
        Public Function ToPourcentString(value As Decimal, decimals As Integer) As String
            Return value.ToString("P" & decimals, CultureInfo.CurrentCulture)
        End Function

        <Extension>
        Public Function ToNumberInvariantString(value As Decimal, decimals As Integer) As String
            Return value.ToString("F" & decimals, CultureInfo.InvariantCulture)
        End Function

        <Extension>
        Public Function ToCustomString(value As Decimal, format As String) As String
            Return value.ToString(format, CultureInfo.CurrentCulture)
        End Function

    End Module

    Public Module DateOnlyExtensions

        <Extension>
        Public Function ToDateTime(value As DateOnly) As Date
            Return value.ToDateTime(TimeOnly.MinValue)
        End Function

    End Module

    Public Module DoubleExtensions

        <Extension>
        Public Function ToNumberString(value As Double, decimals As Integer) As String
            Return value.ToString("N" & decimals, CultureInfo.CurrentCulture)
        End Function

    End Module

    Public Module ByteExtensions

        <Extension>
        Public Function ToNumberString(value As Byte) As String
            Return value.ToString("N0", CultureInfo.CurrentCulture)
        End Function

    End Module

    Public Module Int32Extensions

        <Extension>
        Public Function ToNumberString(value As Integer, Optional decimals As Integer = 0) As String
            Return value.ToString("N" & decimals, CultureInfo.CurrentCulture)
        End Function

        <Extension>
        Public Function ToNumberInvariantString(value As Integer) As String
            Return value.ToString(CultureInfo.InvariantCulture)
        End Function

    End Module

    Public Module StringExtensions

        <Extension>
        Public Function ToFormatInvariant(format As String, ParamArray args() As Object) As String
            Return String.Format(CultureInfo.InvariantCulture, format, args)
        End Function

        <Extension>
        Public Function ToFormat(format As String, ParamArray args() As Object) As String
            Return String.Format(CultureInfo.CurrentCulture, format, args)
        End Function

        ''' <summary>
        ''' An address block on one line: its non-empty lines joined by ", ".
        ''' </summary>
        <Extension>
        Public Function ToPrintString(value As String) As String
            Return String.Join(", ", If(value, String.Empty).Split({vbCrLf, vbLf, vbCr}, StringSplitOptions.RemoveEmptyEntries Or StringSplitOptions.TrimEntries))
        End Function

    End Module

End Namespace

Namespace GallaTor.Common

    ''' <summary>
    ''' Stand-in for the Windows font list: a font counts as installed when fontconfig lists its
    ''' family, or when a font file of that name lies in the fonts folder (the setting
    ''' DossierPolices).
    ''' </summary>
    Public NotInheritable Class WindowsFont

        Private Sub New()
        End Sub

        Public Shared Property DossierPolices As String

        Public Shared Function CheckFont(fontName As String) As Boolean
            If Not String.IsNullOrEmpty(DossierPolices) AndAlso IO.Directory.Exists(DossierPolices) AndAlso
               IO.Directory.EnumerateFiles(DossierPolices).Any(Function(f) String.Equals(IO.Path.GetFileNameWithoutExtension(f), fontName, StringComparison.OrdinalIgnoreCase)) Then Return True
            Try
                Using p As Process = Process.Start(New ProcessStartInfo("fc-list", ": family") With {.RedirectStandardOutput = True, .UseShellExecute = False})
                    Dim familles As String = p.StandardOutput.ReadToEnd()
                    p.WaitForExit()
                    Return familles.Split({vbLf, ","}, StringSplitOptions.TrimEntries).Any(Function(f) String.Equals(f, fontName, StringComparison.OrdinalIgnoreCase))
                End Using
            Catch ex As ComponentModel.Win32Exception
                Return False
            End Try
        End Function

    End Class

End Namespace

Namespace GallaTor.UI.Core

    Public Enum FormIcons
        Loupe
    End Enum

    Public Enum MessageQuestionType
        Information
        Warning
    End Enum

    Public Enum UserMessageResponse
        No
        Yes
    End Enum

    Public NotInheritable Class UserMessage

        Private Sub New()
        End Sub

        Public Shared Sub MessageCritical(title As String, format As String, ParamArray args() As Object)
            Console.Error.WriteLine($"ERREUR - {title} : {String.Format(format, args)}")
        End Sub

        Public Shared Sub MessageWarning(title As String, message As String)
            Console.Error.WriteLine($"ATTENTION - {title} : {message}")
        End Sub

        ''' <summary>
        ''' Asks on the console; any answer but yes (o, oui, y, yes) is No.
        ''' </summary>
        Public Shared Function MessageQuestion(type As MessageQuestionType, title As String, message As String) As UserMessageResponse
            Console.Error.Write($"QUESTION - {title} : {message} (o/n) ")
            Dim reponse As String = Console.In.ReadLine()?.Trim().ToLowerInvariant()
            Return If(reponse = "o" OrElse reponse = "oui" OrElse reponse = "y" OrElse reponse = "yes", UserMessageResponse.Yes, UserMessageResponse.No)
        End Function

    End Class

End Namespace
