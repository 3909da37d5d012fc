Partial Public Class PreferencesDialog
    
    '''<summary>
    '''BorderGrid Name Field
    '''</summary>
    '''<remarks></remarks>
    Friend WithEvents BorderGrid As System.Windows.Controls.Border
    
    '''<summary>
    '''GridWrapper Name Field
    '''</summary>
    '''<remarks></remarks>
    Friend WithEvents GridWrapper As System.Windows.Controls.Grid
    
    '''<summary>
    '''TextBlockHeadingGeneral Name Field
    '''</summary>
    '''<remarks></remarks>
    Friend WithEvents TextBlockHeadingGeneral As System.Windows.Controls.TextBlock
    
    '''<summary>
    '''CheckBoxShowInFullScreen Name Field
    '''</summary>
    '''<remarks></remarks>
    Friend WithEvents CheckBoxShowInFullScreen As System.Windows.Controls.CheckBox
    
    '''<summary>
    '''CheckBoxHideButtons Name Field
    '''</summary>
    '''<remarks></remarks>
    Friend WithEvents CheckBoxHideButtons As System.Windows.Controls.CheckBox
    
    '''<summary>
    '''TextBlockHideButtonsTip Name Field
    '''</summary>
    '''<remarks></remarks>
    Friend WithEvents TextBlockHideButtonsTip As System.Windows.Controls.TextBlock
    
    '''<summary>
    '''GroupBoxVotesBeforeReveal Name Field
    '''</summary>
    '''<remarks></remarks>
    Friend WithEvents GroupBoxVotesBeforeReveal As System.Windows.Controls.GroupBox
    
    '''<summary>
    '''RadioButtonVotesBeforeRevealShow Name Field
    '''</summary>
    '''<remarks></remarks>
    Friend WithEvents RadioButtonVotesBeforeRevealShow As System.Windows.Controls.RadioButton
    
    '''<summary>
    '''RadioButtonVotesBeforeRevealObscure Name Field
    '''</summary>
    '''<remarks></remarks>
    Friend WithEvents RadioButtonVotesBeforeRevealObscure As System.Windows.Controls.RadioButton
    
    '''<summary>
    '''RadioButtonVotesBeforeRevealHide Name Field
    '''</summary>
    '''<remarks></remarks>
    Friend WithEvents RadioButtonVotesBeforeRevealHide As System.Windows.Controls.RadioButton
    
    '''<summary>
    '''GroupBoxDisplayOrderHeader Name Field
    '''</summary>
    '''<remarks></remarks>
    Friend WithEvents GroupBoxDisplayOrderHeader As System.Windows.Controls.GroupBox
    
    '''<summary>
    '''RadioButtonDisplayOrderAsc Name Field
    '''</summary>
    '''<remarks></remarks>
    Friend WithEvents RadioButtonDisplayOrderAsc As System.Windows.Controls.RadioButton
    
    '''<summary>
    '''RadioButtonDisplayOrderDesc Name Field
    '''</summary>
    '''<remarks></remarks>
    Friend WithEvents RadioButtonDisplayOrderDesc As System.Windows.Controls.RadioButton
    
    '''<summary>
    '''GroupBoxRevealOrderHeader Name Field
    '''</summary>
    '''<remarks></remarks>
    Friend WithEvents GroupBoxRevealOrderHeader As System.Windows.Controls.GroupBox
    
    '''<summary>
    '''RadioButtonRevealOrderAsc Name Field
    '''</summary>
    '''<remarks></remarks>
    Friend WithEvents RadioButtonRevealOrderAsc As System.Windows.Controls.RadioButton
    
    '''<summary>
    '''RadioButtonRevealOrderDesc Name Field
    '''</summary>
    '''<remarks></remarks>
    Friend WithEvents RadioButtonRevealOrderDesc As System.Windows.Controls.RadioButton
    
    '''<summary>
    '''TextBlockMaxPlayers Name Field
    '''</summary>
    '''<remarks></remarks>
    Friend WithEvents TextBlockMaxPlayers As System.Windows.Controls.TextBlock
    
    '''<summary>
    '''TextBoxMaxPlayers Name Field
    '''</summary>
    '''<remarks></remarks>
    Friend WithEvents TextBoxMaxPlayers As System.Windows.Controls.TextBox
    
    '''<summary>
    '''TextBlockMaxPlayersTip Name Field
    '''</summary>
    '''<remarks></remarks>
    Friend WithEvents TextBlockMaxPlayersTip As System.Windows.Controls.TextBlock
    
    '''<summary>
    '''CheckBoxStartOnLeaderboardMidPresentation Name Field
    '''</summary>
    '''<remarks></remarks>
    Friend WithEvents CheckBoxStartOnLeaderboardMidPresentation As System.Windows.Controls.CheckBox
    
    '''<summary>
    '''TextBlockHeadingColours Name Field
    '''</summary>
    '''<remarks></remarks>
    Friend WithEvents TextBlockHeadingColours As System.Windows.Controls.TextBlock
    
    '''<summary>
    '''TextBlockBackgroundColorsHeading Name Field
    '''</summary>
    '''<remarks></remarks>
    Friend WithEvents TextBlockBackgroundColorsHeading As System.Windows.Controls.TextBlock
    
    '''<summary>
    '''RectangleBackgroundColour1 Name Field
    '''</summary>
    '''<remarks></remarks>
    Friend WithEvents RectangleBackgroundColour1 As System.Windows.Shapes.Rectangle
    
    '''<summary>
    '''TextBoxBackgroundColour1 Name Field
    '''</summary>
    '''<remarks></remarks>
    Friend WithEvents TextBoxBackgroundColour1 As System.Windows.Controls.TextBox
    
    '''<summary>
    '''RectangleBackgroundColour2 Name Field
    '''</summary>
    '''<remarks></remarks>
    Friend WithEvents RectangleBackgroundColour2 As System.Windows.Shapes.Rectangle
    
    '''<summary>
    '''TextBoxBackgroundColour2 Name Field
    '''</summary>
    '''<remarks></remarks>
    Friend WithEvents TextBoxBackgroundColour2 As System.Windows.Controls.TextBox
    
    '''<summary>
    '''CheckBoxUseGradient Name Field
    '''</summary>
    '''<remarks></remarks>
    Friend WithEvents CheckBoxUseGradient As System.Windows.Controls.CheckBox
    
    '''<summary>
    '''TextBlockTextColourHeading Name Field
    '''</summary>
    '''<remarks></remarks>
    Friend WithEvents TextBlockTextColourHeading As System.Windows.Controls.TextBlock
    
    '''<summary>
    '''RadioButtonTextColourBlack Name Field
    '''</summary>
    '''<remarks></remarks>
    Friend WithEvents RadioButtonTextColourBlack As System.Windows.Controls.RadioButton
    
    '''<summary>
    '''RadioButtonTextColourWhite Name Field
    '''</summary>
    '''<remarks></remarks>
    Friend WithEvents RadioButtonTextColourWhite As System.Windows.Controls.RadioButton
    
    '''<summary>
    '''HyperlinkColorTest Name Field
    '''</summary>
    '''<remarks></remarks>
    Friend WithEvents HyperlinkColorTest As System.Windows.Documents.Hyperlink
    
    '''<summary>
    '''TextBlockBackgroundOpacity Name Field
    '''</summary>
    '''<remarks></remarks>
    Friend WithEvents TextBlockBackgroundOpacity As System.Windows.Controls.TextBlock
    
    '''<summary>
    '''TextBoxBackgroundOpacity Name Field
    '''</summary>
    '''<remarks></remarks>
    Friend WithEvents TextBoxBackgroundOpacity As System.Windows.Controls.TextBox
    
    '''<summary>
    '''SliderBackgroundOpacity Name Field
    '''</summary>
    '''<remarks></remarks>
    Friend WithEvents SliderBackgroundOpacity As System.Windows.Controls.Slider
    
    '''<summary>
    '''CheckBoxOpacityOnSlideBackgrounds Name Field
    '''</summary>
    '''<remarks></remarks>
    Friend WithEvents CheckBoxOpacityOnSlideBackgrounds As System.Windows.Controls.CheckBox
    
    '''<summary>
    '''RunOpacityOnSlideBackgroundTip Name Field
    '''</summary>
    '''<remarks></remarks>
    Friend WithEvents RunOpacityOnSlideBackgroundTip As System.Windows.Documents.Run
    
    '''<summary>
    '''TextBlockHeadingImages Name Field
    '''</summary>
    '''<remarks></remarks>
    Friend WithEvents TextBlockHeadingImages As System.Windows.Controls.TextBlock
    
    '''<summary>
    '''TextBlockHeaderImage Name Field
    '''</summary>
    '''<remarks></remarks>
    Friend WithEvents TextBlockHeaderImage As System.Windows.Controls.TextBlock
    
    '''<summary>
    '''RadioButtonHeaderImageLogo Name Field
    '''</summary>
    '''<remarks></remarks>
    Friend WithEvents RadioButtonHeaderImageLogo As System.Windows.Controls.RadioButton
    
    '''<summary>
    '''RadioButtonHeaderImageSponsor Name Field
    '''</summary>
    '''<remarks></remarks>
    Friend WithEvents RadioButtonHeaderImageSponsor As System.Windows.Controls.RadioButton
    
    '''<summary>
    '''RadioButtonHeaderImageNone Name Field
    '''</summary>
    '''<remarks></remarks>
    Friend WithEvents RadioButtonHeaderImageNone As System.Windows.Controls.RadioButton
    
    '''<summary>
    '''TextBlockBottomImage Name Field
    '''</summary>
    '''<remarks></remarks>
    Friend WithEvents TextBlockBottomImage As System.Windows.Controls.TextBlock
    
    '''<summary>
    '''CheckBoxBottomImageLogo Name Field
    '''</summary>
    '''<remarks></remarks>
    Friend WithEvents CheckBoxBottomImageLogo As System.Windows.Controls.CheckBox
    
    '''<summary>
    '''CheckBoxBottomImageSponsor Name Field
    '''</summary>
    '''<remarks></remarks>
    Friend WithEvents CheckBoxBottomImageSponsor As System.Windows.Controls.CheckBox
    
    '''<summary>
    '''TextBlockImageBarSize Name Field
    '''</summary>
    '''<remarks></remarks>
    Friend WithEvents TextBlockImageBarSize As System.Windows.Controls.TextBlock
    
    '''<summary>
    '''RadioButtonImageBarSizeLarge Name Field
    '''</summary>
    '''<remarks></remarks>
    Friend WithEvents RadioButtonImageBarSizeLarge As System.Windows.Controls.RadioButton
    
    '''<summary>
    '''RadioButtonImageBarSizeSmall Name Field
    '''</summary>
    '''<remarks></remarks>
    Friend WithEvents RadioButtonImageBarSizeSmall As System.Windows.Controls.RadioButton
    
    '''<summary>
    '''TextBlockPlayerImagesHeading Name Field
    '''</summary>
    '''<remarks></remarks>
    Friend WithEvents TextBlockPlayerImagesHeading As System.Windows.Controls.TextBlock
    
    '''<summary>
    '''CheckBoxPlayerImagesMatchVotes Name Field
    '''</summary>
    '''<remarks></remarks>
    Friend WithEvents CheckBoxPlayerImagesMatchVotes As System.Windows.Controls.CheckBox
    
    '''<summary>
    '''CheckBoxPlayerImagesLeaderboards Name Field
    '''</summary>
    '''<remarks></remarks>
    Friend WithEvents CheckBoxPlayerImagesLeaderboards As System.Windows.Controls.CheckBox
    
    '''<summary>
    '''CheckBoxPlayerImagesFinalResults Name Field
    '''</summary>
    '''<remarks></remarks>
    Friend WithEvents CheckBoxPlayerImagesFinalResults As System.Windows.Controls.CheckBox
    
    '''<summary>
    '''TextBlockHeadingFinalResults Name Field
    '''</summary>
    '''<remarks></remarks>
    Friend WithEvents TextBlockHeadingFinalResults As System.Windows.Controls.TextBlock
    
    '''<summary>
    '''TextBlockFinalResultsPlayersToShow Name Field
    '''</summary>
    '''<remarks></remarks>
    Friend WithEvents TextBlockFinalResultsPlayersToShow As System.Windows.Controls.TextBlock
    
    '''<summary>
    '''RadioButtonFinalResultsPlayersToShow1 Name Field
    '''</summary>
    '''<remarks></remarks>
    Friend WithEvents RadioButtonFinalResultsPlayersToShow1 As System.Windows.Controls.RadioButton
    
    '''<summary>
    '''RadioButtonFinalResultsPlayersToShow3 Name Field
    '''</summary>
    '''<remarks></remarks>
    Friend WithEvents RadioButtonFinalResultsPlayersToShow3 As System.Windows.Controls.RadioButton
    
    '''<summary>
    '''RadioButtonFinalResultsPlayersToShow5 Name Field
    '''</summary>
    '''<remarks></remarks>
    Friend WithEvents RadioButtonFinalResultsPlayersToShow5 As System.Windows.Controls.RadioButton
    
    '''<summary>
    '''RadioButtonFinalResultsPlayersToShowAll Name Field
    '''</summary>
    '''<remarks></remarks>
    Friend WithEvents RadioButtonFinalResultsPlayersToShowAll As System.Windows.Controls.RadioButton
    
    '''<summary>
    '''RadioButtonFinalResultsPlayersToShowSkip Name Field
    '''</summary>
    '''<remarks></remarks>
    Friend WithEvents RadioButtonFinalResultsPlayersToShowSkip As System.Windows.Controls.RadioButton
    
    '''<summary>
    '''TextBlockHeadingFonts Name Field
    '''</summary>
    '''<remarks></remarks>
    Friend WithEvents TextBlockHeadingFonts As System.Windows.Controls.TextBlock
    
    '''<summary>
    '''TextBlockFontHeadings Name Field
    '''</summary>
    '''<remarks></remarks>
    Friend WithEvents TextBlockFontHeadings As System.Windows.Controls.TextBlock
    
    '''<summary>
    '''ComboBoxFontHeadings Name Field
    '''</summary>
    '''<remarks></remarks>
    Friend WithEvents ComboBoxFontHeadings As System.Windows.Controls.ComboBox
    
    '''<summary>
    '''TextBlockFontVotes Name Field
    '''</summary>
    '''<remarks></remarks>
    Friend WithEvents TextBlockFontVotes As System.Windows.Controls.TextBlock
    
    '''<summary>
    '''ComboBoxFontVotes Name Field
    '''</summary>
    '''<remarks></remarks>
    Friend WithEvents ComboBoxFontVotes As System.Windows.Controls.ComboBox
    
    '''<summary>
    '''TextBlockHeadingHideTotals Name Field
    '''</summary>
    '''<remarks></remarks>
    Friend WithEvents TextBlockHeadingHideTotals As System.Windows.Controls.TextBlock
    
    '''<summary>
    '''TextBlockHideTotalsDesc Name Field
    '''</summary>
    '''<remarks></remarks>
    Friend WithEvents TextBlockHideTotalsDesc As System.Windows.Controls.TextBlock
    
    '''<summary>
    '''CheckBoxFinalResultsWhenHidden Name Field
    '''</summary>
    '''<remarks></remarks>
    Friend WithEvents CheckBoxFinalResultsWhenHidden As System.Windows.Controls.CheckBox
    
    '''<summary>
    '''CheckBoxAutoHideTotals Name Field
    '''</summary>
    '''<remarks></remarks>
    Friend WithEvents CheckBoxAutoHideTotals As System.Windows.Controls.CheckBox
    
    '''<summary>
    '''WrapPanelAutoHideTotalsRound Name Field
    '''</summary>
    '''<remarks></remarks>
    Friend WithEvents WrapPanelAutoHideTotalsRound As System.Windows.Controls.WrapPanel
    
    '''<summary>
    '''TextBlockAutoHideTotals Name Field
    '''</summary>
    '''<remarks></remarks>
    Friend WithEvents TextBlockAutoHideTotals As System.Windows.Controls.TextBlock
    
    '''<summary>
    '''TextBoxAutoHideTotalsRound Name Field
    '''</summary>
    '''<remarks></remarks>
    Friend WithEvents TextBoxAutoHideTotalsRound As System.Windows.Controls.TextBox
    
    '''<summary>
    '''RadioButtonHideLeaderboardAlways Name Field
    '''</summary>
    '''<remarks></remarks>
    Friend WithEvents RadioButtonHideLeaderboardAlways As System.Windows.Controls.RadioButton
    
    '''<summary>
    '''RadioButtonHideLeaderboardTotalsHidden Name Field
    '''</summary>
    '''<remarks></remarks>
    Friend WithEvents RadioButtonHideLeaderboardTotalsHidden As System.Windows.Controls.RadioButton
    
    '''<summary>
    '''RadioButtonHideLeaderboardNever Name Field
    '''</summary>
    '''<remarks></remarks>
    Friend WithEvents RadioButtonHideLeaderboardNever As System.Windows.Controls.RadioButton
    
    '''<summary>
    '''TextBlockHeadingAutoRun Name Field
    '''</summary>
    '''<remarks></remarks>
    Friend WithEvents TextBlockHeadingAutoRun As System.Windows.Controls.TextBlock
    
    '''<summary>
    '''TextBlockAutoRunDesc Name Field
    '''</summary>
    '''<remarks></remarks>
    Friend WithEvents TextBlockAutoRunDesc As System.Windows.Controls.TextBlock
    
    '''<summary>
    '''CheckBoxAutoRunStartOnLoad Name Field
    '''</summary>
    '''<remarks></remarks>
    Friend WithEvents CheckBoxAutoRunStartOnLoad As System.Windows.Controls.CheckBox
    
    '''<summary>
    '''CheckBoxAutoRunPauseOnFinalResults Name Field
    '''</summary>
    '''<remarks></remarks>
    Friend WithEvents CheckBoxAutoRunPauseOnFinalResults As System.Windows.Controls.CheckBox
    
    '''<summary>
    '''CheckBoxAutoRunPauseOnCustomSlide Name Field
    '''</summary>
    '''<remarks></remarks>
    Friend WithEvents CheckBoxAutoRunPauseOnCustomSlide As System.Windows.Controls.CheckBox
    
    '''<summary>
    '''TextBlockAutoRunInterval Name Field
    '''</summary>
    '''<remarks></remarks>
    Friend WithEvents TextBlockAutoRunInterval As System.Windows.Controls.TextBlock
    
    '''<summary>
    '''TextBoxAutoRunInterval Name Field
    '''</summary>
    '''<remarks></remarks>
    Friend WithEvents TextBoxAutoRunInterval As System.Windows.Controls.TextBox
    
    '''<summary>
    '''TextBlockAutoRunIntervalTip Name Field
    '''</summary>
    '''<remarks></remarks>
    Friend WithEvents TextBlockAutoRunIntervalTip As System.Windows.Controls.TextBlock
    
    '''<summary>
    '''HyperlinkResetToDefaults Name Field
    '''</summary>
    '''<remarks></remarks>
    Friend WithEvents HyperlinkResetToDefaults As System.Windows.Documents.Hyperlink
    
    '''<summary>
    '''ButtonCancel Name Field
    '''</summary>
    '''<remarks></remarks>
    Friend WithEvents ButtonCancel As System.Windows.Controls.Button
    
    '''<summary>
    '''ButtonSave Name Field
    '''</summary>
    '''<remarks></remarks>
    Friend WithEvents ButtonSave As System.Windows.Controls.Button
    
    '''<summary>
    '''TextBlockSaveResult Name Field
    '''</summary>
    '''<remarks></remarks>
    Friend WithEvents TextBlockSaveResult As System.Windows.Controls.TextBlock
End Class
