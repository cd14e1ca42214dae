// Stand-in for the CAD host's interop (constants); written from the add-ins' callers, not the vendor library.
namespace SolidWorks.Interop.swconst;

/// <summary>
/// Each enum holds only the members listed, while the public interop enums define many more; a
/// member missing here fails to compile against this stub.
/// </summary>
public enum swDocumentTypes_e { swDocPART = 1, swDocASSEMBLY = 2, swDocDRAWING = 3 }
public enum swCommandItemType_e { swMenuItem = 1, swToolbarItem = 2 }
public enum swCommandTabButtonTextDisplay_e { swCommandTabButton_TextHorizontal = 1 }
public enum swComponentSuppressionState_e { swComponentFullyResolved = 2, swComponentResolved = 3 }
public enum swCustomInfoType_e { swCustomInfoUnknown = 0, swCustomInfoText = 30, swCustomInfoNumber = 3 }
public enum swMessageBoxBtn_e { swMbOk = 2 }
public enum swMessageBoxIcon_e { swMbStop = 4 }
public enum swNotifyEntityType_e { swNotifyConfiguration = 1, swNotifyComponent = 2 }
public enum swOpenDocOptions_e { swOpenDocOptions_Silent = 1, swOpenDocOptions_ViewOnly = 4 }
public enum swSaveAsOptions_e { swSaveAsOptions_Silent = 1 }
public enum swSaveAsNotifyCause_e { swSaveAsNotifyCause_SaveAs = 1, swSaveAsNotifyCause_SaveNewVersion = 2, swSaveAsNotifyCause_SaveBodiesToPart = 3, swSaveAsNotifyCause_SetName = 4, swSaveAsNotifyCause_SaveCopyNotifyUpdateWindows = 5 }
public enum swUserPreferenceOption_e { swDetailingNoOptionSpecified = 0 }
public enum swUserPreferenceStringValue_e { swDefaultTemplatePart = 8, swFileLocationsMaterialPropertyDatabases = 28 }
public enum swUserPreferenceToggle_e { swToggleShowOrigin = 1, swToggleShowPlanes = 2 }
public enum swUserPreferenceIntegerValue_e { swIntegerUnitSystem = 1, swIntegerDecimalPlaces = 2 }
public enum swUserPreferenceDoubleValue_e { swDoubleTextHeight = 1, swDoubleArrowSize = 2 }
public enum swUserPreferenceTextFormat_e { swTextFormatNotes = 1, swTextFormatDimensions = 2 }
public enum swSelectType_e { swSelEDGES = 1, swSelFACES = 2, swSelCOORDSYS = 61 }
public enum swSelectOption_e { swSelectOptionDefault = 0 }
public enum swRebuildOnActivation_e { swRebuildActiveDoc = 1 }
public enum swInConfigurationOpts_e { swThisConfiguration = 1 }
public enum swRefPlaneReferenceConstraints_e { swRefPlaneReferenceConstraint_Coincident = 4, swRefPlaneReferenceConstraint_Angle = 16, swRefPlaneReferenceConstraint_OptionFlip = 256 }
public enum swEndConditions_e { swEndCondBlind = 0 }
public enum swSketchSegments_e { swSketchLINE = 0, swSketchARC = 1 }
public enum swDwgPaperSizes_e { swDwgPaperAsize = 0 }
public enum swCreateFeatureBodyOpts_e { swCreateFeatureBodySimplify = 2 }
public enum swBodyType_e { swSolidBody = 0 }
public enum swAddGroupBoxOptions_e { swGroupBoxOptions_Expanded = 1, swGroupBoxOptions_Visible = 2 }
public enum swAddControlOptions_e { swControlOptions_Visible = 1, swControlOptions_Enabled = 2 }
public enum swPropertyManagerPageControlType_e { swControlType_Checkbox = 2, swControlType_Numberbox = 6, swControlType_Selectionbox = 10 }
public enum swPropertyManagerPageOptions_e { swPropertyManagerOptions_OkayButton = 1, swPropertyManagerOptions_CancelButton = 2 }
public enum swNumberboxUnitType_e { swNumberBoxUnitType_Length = 1 }
public enum swPropertyManagerPageCloseReasons_e { swPropertyManagerPageClose_Okay = 1, swPropertyManagerPageClose_Cancel = 2 }
