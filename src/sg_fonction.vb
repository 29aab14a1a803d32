Option Strict Off
Option Explicit On
Imports VB = Microsoft.VisualBasic
Imports System.Drawing

<ComClass(sg_fonction.ClassId, sg_fonction.InterfaceId, sg_fonction.EventsId)> Public Class sg_fonction

#Region "COM GUIDs"
    ''' <summary>
    ''' Registered COM clients find the class by these GUIDs, so changing them breaks existing
    ''' callers.
    ''' </summary>
    Public Const ClassId As String = "2203105a-95ff-45e9-8a5d-aa987e55647c"
    Public Const InterfaceId As String = "9221fea9-f175-4fde-8113-70aae54d00c8"
    Public Const EventsId As String = "87469b2d-0d38-4314-abcc-b22d7b79d492"
#End Region

    Public Sub New()
        MyBase.New()
    End Sub

	'
    '   Retourne l'instance recherchee (la premiere occurence = 1) de chaine_compl : chaine completement chargee
    '   Separateur "|" par defaut
    '
    Public Function entry(ByVal chaine_compl As String, ByVal instance_recherchee As String, Optional ByVal separateur As String = "|") As String
		
		
        Dim pos, taille As Integer
        Dim mot, chaine As String
		
		
        If IsDBNull(chaine_compl) Then
            chaine = ""
        Else
            chaine = chaine_compl
        End If
        mot = ""
        taille = Len(separateur)
        pos = 1

        Dim i As Integer
		
        ' The field number arrives as text and is converted to a number here; fields count from 1,
        ' and 0 or less returns an empty string.
        For i = 1 To instance_recherchee
            Dim suivante As Integer
            ' A binary compare, so a letter separator matches only in the same case.
            suivante = InStr(pos, chaine, separateur, CompareMethod.Binary)
			
			
			
            ' The last field has no separator after it, so it runs to the end; asking past the
            ' last field returns an empty string.
            If suivante = 0 Then 'il n'y a pas de separateur
				
                If instance_recherchee = 1 Then
                    mot = chaine
                Else
                    If i = instance_recherchee Then
                        mot = Mid(chaine, pos)
                    End If
                End If
                Exit For
            End If
            If i = instance_recherchee Then
                ' Example: entry("a|bc|d", "2") finds the separator at 5 with pos 3 and returns
                ' "bc".
                mot = Mid(chaine, pos, suivante - pos)
                Exit For
            End If
            ' Step past the whole separator so that separators longer than one character work.
            pos = suivante + taille
        Next 
		
        entry = mot
		
    End Function

	'
    ' 	Retourne le nombre total d'instances d'une chaine
	'
    Public Function num_entries(ByVal chaine_compl As String, Optional ByVal separateur As String = "|") As Integer
		
        Dim pos, nombre, num_separateurp1, taille As Integer
		
        nombre = 1
		
        If IsDBNull(chaine_compl) Then
			
            num_entries = nombre
            Exit Function
			
        End If
		
		
        ' As in lookup, an empty separator stands for the default "|"; searching for "" would
        ' never move past pos.
        If separateur = "" Then separateur = "|"
        pos = 1
        taille = Len(separateur)
		
        Do 
			
            ' The count is separators plus one, so "a|b|c" gives 3 and an empty string gives 1.
            num_separateurp1 = InStr(pos, chaine_compl, separateur, CompareMethod.Binary)
            If num_separateurp1 <= 0 Then Exit Do
			
            nombre = nombre + 1
            pos = num_separateurp1 + taille
			
        Loop 
		
        num_entries = nombre
		
    End Function
	
	
	'------------------------------------------------------------------
	'Trouve le n° du champs contenant la chaine dans la chaine complete
	'-----------------------------------------------------------------
    Public Function lookup(ByVal chaine_compl As String, ByVal chaine_rech As String, Optional ByVal separateur As String = "|") As Long
		
        Dim t_chaine As Object
        Dim i As Long

        On Error GoTo erreur

        If separateur = "" Then
            separateur = "|"
        End If

        ' A text compare splits, so a letter separator matches in either case; the fields
        ' are then upper-cased so the match ignores case too.
        t_chaine = Split(chaine_compl, separateur, , CompareMethod.Text)
		

        For i = 0 To UBound(t_chaine)

            t_chaine(i) = UCase(t_chaine(i))
			
            If t_chaine(i) = UCase(chaine_rech) Then
                ' Returns the 1-based position of the first match, e.g. "B" in "a|b|c" gives 2; no
                ' match or any error gives 0.
                lookup = i + 1
                Exit For
            End If
        Next i
        Exit Function
		
erreur: 
        lookup = 0
        Exit Function

    End Function

	' ---------------------------------------------------------------------------
	'  Chargement de la police
    Public Function la_police(Optional ByVal option_police As String = "") As Font
        Dim i As Integer
        Dim nom_police As String = ""




        Dim ta_options() As String ' Taille de la police : "12", Mots reserves "R","G","N","I","U","B", police : "Arial Narrow"
        ta_options = Split(option_police, ",")
        Dim style_italique As Boolean = False
        Dim style_barre As Boolean = False
        Dim style_gras As Boolean = False
        Dim style_souligne As Boolean = False

        Dim vta_font_style As System.Drawing.FontStyle

        ' Without a size in the options the font gets the default size, 10.
        Dim valeur_taille_police As Single = 10
        ' Pour toutes les options de la police ( séparées par des virgules i.e : "Arial Narrow,10,gras"
        For i = 0 To UBound(ta_options)
            Try
                ' Only the first character is tested; a token that then fails to convert is
                ' reported by the catch below and the other tokens are still read.
                If IsNumeric(Left$(ta_options(i), 1)) Then ' C'est la taille !!
                    ' A dot or a comma marks the decimals, whatever the culture: "10.5" and
                    ' "10,5" both give 10.5.
                    valeur_taille_police = Single.Parse(Replace(ta_options(i), ",", "."), Globalization.CultureInfo.InvariantCulture)
                    If valeur_taille_police = 0 Then   ' Valeur de la taille pas entrée ( la bonne )
                        valeur_taille_police = 10
                    End If
                Else
                    If LCase(ta_options(i)) = "gras" Then
                        If style_gras = False Then
                            ' Styles are built by adding flag values onto Regular, which is 0;
                            ' each flag is added once, however often its word is given.
                            vta_font_style += System.Drawing.FontStyle.Bold
                            style_gras = True
                        End If
                    ElseIf LCase(ta_options(i)) = "souligne" Then
                        If style_souligne = False Then
                            vta_font_style += System.Drawing.FontStyle.Underline
                            style_souligne = True
                        End If
                    ElseIf LCase(ta_options(i)) = "italique" Then
                        If style_italique = False Then
                            vta_font_style += System.Drawing.FontStyle.Italic
                            style_italique = True
                        End If
                    ElseIf LCase(ta_options(i)) = "barre" Then
                        If style_barre = False Then
                            vta_font_style += System.Drawing.FontStyle.Strikeout
                            style_barre = True
                        End If
                    ElseIf LCase(ta_options(i)) = "regular" Then
                    Else    ' Nom de la police
                        ' Any other word is taken as the font name; if several appear, the last
                        ' one wins.
                        nom_police = ta_options(i)
                    End If
                End If
            Catch ex As Exception
                MsgBox("Pb de chargement de la police " & nom_police & " " & option_police, MsgBoxStyle.Exclamation, "Erreur police")
                'On continue avec les autres
            End Try
        Next i

        Dim taPoliceObjet As Font
        Dim taFontFamily As FontFamily = FontFamily.GenericSansSerif
        Dim taGraphicsUnit As GraphicsUnit = GraphicsUnit.Point

        ' If the font cannot be built, the message is shown and Nothing is returned.
        Try
            If nom_police <> "" Then
                taPoliceObjet = New Font(nom_police, valeur_taille_police, vta_font_style, taGraphicsUnit)
            Else    ' Police par défaut
                taPoliceObjet = New Font(taFontFamily, valeur_taille_police, vta_font_style)
            End If
        Catch ex As Exception
            MsgBox("Pb de chargement de la police " & nom_police & " " & option_police, MsgBoxStyle.Exclamation, "Erreur police")
        End Try

        'installe la la_police chargée ( pas le nom de la_police !!!!! )
        la_police = taPoliceObjet

    End Function

End Class
