#Region " Imports "
' ######################################################################
' #            I M P O R T S
' #
' ######################################################################
Imports System.Data
Imports System.Windows.Forms
Imports System.Drawing.Printing
Imports System.Threading
Imports ContourComponents.OLAP
#End Region


#Region " Class    : sg_cube "
' ######################################################################
' #            C L A S S     sg_cube
' #
' ######################################################################

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
<ComClass(sg_cube.ClassId, sg_cube.InterfaceId, sg_cube.EventsId)> _
Partial Public Class sg_cube
    Inherits System.Windows.Forms.Form
    Implements i_sg_cube

    'Requise par le Concepteur Windows Form
    Private components As System.ComponentModel.IContainer

    ''' <summary>
    ''' These constants feed the ComClass attribute and form the COM identity of the class, its
    ''' interface and its event interface. COM clients bind to these exact identifiers, so changing
    ''' any of them after registration leaves existing clients unable to create the class or receive
    ''' its events.
    ''' </summary>
    Public Const ClassId As String = "c201de2d-cd6d-48a8-926b-2689ed4fa158"
    ''' <summary>
    ''' Must stay distinct from ClassId and EventsId, because each one names a separate COM type.
    ''' </summary>
    Public Const InterfaceId As String = "9a322417-42ea-41e4-91b7-268c136934e5"
    Public Const EventsId As String = "2b6a0968-795f-4613-b50c-93fa263c2a6d"

    ' <<< MODULE VARIABLE DECLARATION SECTION >>>'{{{
    ' ##################################################################


    ' ########################################


    ' ----------------------
    ' - PRIVATE Data        -
    ' ----------------------


    Private la_methode As String

    'superutilisateur ou consultant
    Private m_superutilisateur As String

    'pour memoriser le dernier fichier ouvert par l'utilisateur
    Private m_nom_fichier As String
    Private m_frooze As String
    Private m_demi_frooze As String


    'pour les formules
    Private m_param As String
    Private m_texte_entete As String
    Private m_look As String
    Private m_format_defaut As String

    Private m_datatable As DataTable

    Private thread As Thread
    Private stopThread As Boolean

    Private m_on_exporte As String

    Private m_les_dimensions As String
    Private m_les_dimensions_inv As String
    Private m_les_mesures As String
    Private m_les_types_mesures As String
    Private m_les_titres_dim As String
    Private m_les_titres_dim_inv As String
    Private m_les_titres_mes As String
    Private m_le_type_date As String
    Private m_le_champ_date As String
    Private m_les_formules As String
    Private m_les_champs_formules As String

    Private m_police As String

    Private les_fields_formules As String

    Private m_le_titre As String

    'variable pour gerer les nouveautés 29/01/2008

    'pour la barre du haut
    Private m_ouvert_h As Short

    'pour memoriser la méthode d'ouverture 
    Private m_modale As String

    'memorisation des valeurs de filtre de candidats
    Private m_dim_filtre As String
    Private m_val_filtre As String

    'pour la barre de droite
    Private m_ouvert_v As Short

    'ajout 11/09/2013
    'pour la récupération des datasets
    Private m_recordset As ADODB.Recordset
    Private m_recordset1 As ADODB.Recordset
    Private m_recordset2 As ADODB.Recordset
    Private m_recordset3 As ADODB.Recordset
    Private m_recordset4 As ADODB.Recordset
    Private m_recordset5 As ADODB.Recordset
    Private m_recordset6 As ADODB.Recordset
    Private m_recordset7 As ADODB.Recordset
    Private m_recordset8 As ADODB.Recordset
    Private m_recordset9 As ADODB.Recordset

    ' ##################################################################

    'Form remplace la méthode Dispose pour nettoyer la liste des composants.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        ' When disposing is False the call comes from the finalizer, and managed components are
        ' left alone because they may already have been finalized. The components field is still
        ' Nothing when the designer added no component that needs disposal, so it has to be
        ' checked.
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        ' The base call runs whether disposing is True or False, so the form's own window
        ' resources are released even when there is nothing in components.
        MyBase.Dispose(disposing)
    End Sub

End Class
#End Region
