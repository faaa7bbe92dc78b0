' Describes the ribbon groups that drive text comparison: template, mode, criteria and method
' selectors, option check boxes, font and view controls, and action buttons. It also declares
' methods that fill, apply, check and enable these controls from settings, templates, language and
' license state.
Imports C1.Win.C1Ribbon
Imports PrileTix.Compare.Contracts

Public Interface IRgTextCompare
    Property CurrentSettings As ISettings
    Property CurrentTemplate As ITemplate
    ''' <summary>
    ''' The two groups are writable while the individual controls are read-only, so whole groups can
    ''' be assigned from outside.
    ''' </summary>
    Property rgSettings As RibbonGroup
    Property rgViewSetting As RibbonGroup
    ReadOnly Property CmbTemplate As RibbonComboBox
    ReadOnly Property CmbModeView As RibbonComboBox
    ReadOnly Property CmbCriteria As RibbonComboBox
    ReadOnly Property CmbMethod As RibbonComboBox
    ReadOnly Property ChkOZFormat As RibbonCheckBox
    ReadOnly Property ChkReplaceUnits As RibbonCheckBox
    ReadOnly Property ChkReplaceUmlauts As RibbonCheckBox
    ReadOnly Property ChkDbSpace As RibbonCheckBox
    ReadOnly Property ChkCaseSensitive As RibbonCheckBox
    ReadOnly Property ChkSpaceLine As RibbonCheckBox
    ReadOnly Property BtnFontDialog As RibbonButton
    ReadOnly Property CmbFont As RibbonComboBox
    ReadOnly Property CmbFontSize As RibbonComboBox
    ReadOnly Property ChkLineBreak As RibbonCheckBox
    ReadOnly Property ChkSyncScroll As RibbonCheckBox
    ReadOnly Property ChkEOFMarker As RibbonCheckBox

    Property Font As Drawing.Font
    Property rBtnCompare As RibbonButton
    Property rBtnProtocol As RibbonButton
    ReadOnly Property BtnStatistic As RibbonButton
    ReadOnly Property rBtnTrial As RibbonButton

    ''' <summary>
    ''' The target combo box is a parameter, so the caller chooses which combo receives the
    ''' templates.
    ''' </summary>
    Sub FillCmbTemplate(settings As ISettings, cmbTemplate As RibbonComboBox)

    Sub MakeRGControlsEnabled(template As ITemplate)

    Sub SelectedLanguageChanged(SelectedLanguage As String)

    'Setting
    Sub ApplyCurrentSettings(currentSettings As ISettings)

    Sub ApplyCurrentTemplate(template As ITemplate)

    Sub CheckTemplateChanged(template As ITemplate)


    Sub TemplateSyncChanged(sync As ISettings.enSynchronize)

    ''' <summary>
    ''' These helpers take the button or group as an argument, so one method serves any control.
    ''' </summary>
    Sub EnableButtons(button As RibbonButton, value As Boolean)

    Sub ShowRibbonGroup(grp As RibbonGroup, value As Boolean)

    Sub EnableRibbonGroup(grp As RibbonGroup, value As Boolean)

    Sub ApplyLicense()

End Interface
