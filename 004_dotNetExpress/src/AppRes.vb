''' <summary>
''' Holds the numeric string-resource identifiers that code hands to Utils.FromZRX.LoadRes along
''' with a fallback text, as GeContainer does for its window title with IDS_GE_ImportToZALDELIX. The
''' constants are grouped by name prefix (GE, RefM and SPH), plus shared OK and Cancel entries. No
''' two constants share a value, so each lookup resolves to a single resource entry.
''' </summary>
Public Class AppRes

    ''' <summary>
    ''' Each value must equal the ID of the matching entry in the string table that LoadRes reads,
    ''' since the constant is only a key and carries no text of its own.
    ''' </summary>
    Public Const IDS_GE_ImportToZALDELIX As UInteger = 249
    Public Const IDS_GE_PictureUnits As UInteger = 250
    ''' <summary>
    ''' These generic button texts sit far below the rest of the class at 142 and 143, and the SPH
    ''' group keeps its own OK and Cancel IDs at 358 and 359, so a dialog can use either pair.
    ''' </summary>
    Public Const IDS_OK As UInteger = 142
    Public Const IDS_Cancel As UInteger = 143

    ''' <summary>
    ''' The unit names run contiguously from 253 to 260, imperial units first and then metric, but
    ''' no shown code computes an ID from that order, so each unit is looked up by its own constant.
    ''' </summary>
    Public Const IDS_GE_Inches As UInteger = 253
    Public Const IDS_GE_Feet As UInteger = 254
    Public Const IDS_GE_Yards As UInteger = 255
    Public Const IDS_GE_Miles As UInteger = 256
    Public Const IDS_GE_Millimeters As UInteger = 257
    Public Const IDS_GE_Centimeters As UInteger = 258
    Public Const IDS_GE_Meters As UInteger = 259
    Public Const IDS_GE_Kilometers As UInteger = 260
    Public Const IDS_GE_WarningMSG As UInteger = 261
    Public Const IDS_GE_WarningTitle As UInteger = 262
    Public Const IDS_GE_Error As UInteger = 263
    Public Const IDS_GE_ImportBlackAndWhite As UInteger = 264

    ''' <summary>
    ''' The RefM block occupies 265 through 300 and 303 through 308, skipping 301 and 302, so any
    ''' new entry placed in that gap must not collide with an ID used elsewhere in this class.
    ''' </summary>
    Public Const IDS_RefM_AllDrawings As UInteger = 265
    Public Const IDS_RefM_NoDrawings As UInteger = 266
    Public Const IDS_RefM_AddAuto As UInteger = 267
    Public Const IDS_RefM_Images As UInteger = 268
    Public Const IDS_RefM_PlotConfigurations As UInteger = 269
    Public Const IDS_RefM_PlotConfiguration As UInteger = 270
    Public Const IDS_RefM_Fonts As UInteger = 271
    Public Const IDS_RefM_Shapes As UInteger = 272
    Public Const IDS_RefM_Xrefs As UInteger = 273
    Public Const IDS_RefM_FailedToOpen As UInteger = 274
    Public Const IDS_RefM_BeUsing As UInteger = 275
    Public Const IDS_RefM_NotFound As UInteger = 276
    Public Const IDS_RefM_Resolved As UInteger = 277
    Public Const IDS_RefM_DifferentPath As UInteger = 278
    Public Const IDS_RefM_Error As UInteger = 279
    Public Const IDS_RefM_NotLoaded As UInteger = 280
    Public Const IDS_RefM_LoadOrNot As UInteger = 281
    Public Const IDS_RefM_FailToSave As UInteger = 282
    Public Const IDS_RefM_DrawingUpdatedSuccessfully As UInteger = 283
    Public Const IDS_RefM_RefUpdatedSuccessfully As UInteger = 284
    Public Const IDS_RefM_AddDrawing As UInteger = 285
    Public Const IDS_RefM_EditPath As UInteger = 286
    Public Const IDS_RefM_FindAndReplace As UInteger = 287
    Public Const IDS_RefM_ApplyChanges As UInteger = 288
    Public Const IDS_RefM_Type As UInteger = 289
    Public Const IDS_RefM_Status As UInteger = 290
    Public Const IDS_RefM_FileName As UInteger = 291
    Public Const IDS_RefM_ReferenceName As UInteger = 292
    Public Const IDS_RefM_SavedPath As UInteger = 293
    Public Const IDS_RefM_FoundPath As UInteger = 294
    Public Const IDS_RefM_HostDrawing As UInteger = 295
    Public Const IDS_RefM_HostVersion As UInteger = 296
    Public Const IDS_RefM_PathNotExist As UInteger = 297
    Public Const IDS_RefM_SpecifyPath As UInteger = 298
    Public Const IDS_RefM_BrowseFolder As UInteger = 299
    Public Const IDS_RefM_NewPath As UInteger = 300
    Public Const IDS_RefM_FindPath As UInteger = 303
    Public Const IDS_RefM_ReplacePath As UInteger = 304
    Public Const IDS_RefM_ReplaceAll As UInteger = 305
    Public Const IDS_RefM_ReferenceManager As UInteger = 306
    Public Const IDS_RefM_FindAndReplacePath As UInteger = 307
    Public Const IDS_RefM_EditSelectedPaths As UInteger = 308

    ''' <summary>
    ''' These three RefM IDs fall outside the block's range: 251 and 252 sit between the GE
    ''' picture-units and inches entries, and 363 sits inside the SPH range. Adding an ID anywhere
    ''' therefore means checking the whole class for reuse, not just the neighbouring group.
    ''' </summary>
    Public Const IDS_RefM_Unsaved As UInteger = 251
    Public Const IDS_RefM_AppFP As UInteger = 252
    Public Const IDS_RefM_Replaced As UInteger = 363

    ''' <summary>
    ''' The SPH group runs from 309 to 370 but skips 353 and 363, and 363 is already taken by
    ''' IDS_RefM_Replaced.
    ''' </summary>
    Public Const IDS_SPH_SelectPoint As UInteger = 309
    Public Const IDS_SPH_NotFoundEnt As UInteger = 310
    Public Const IDS_SPH_Done As UInteger = 311
    Public Const IDS_SPH_InvalidImageName As UInteger = 312
    Public Const IDS_SPH_ValidCharacters As UInteger = 313
    Public Const IDS_SPH_PlacementAcceptable As UInteger = 314
    Public Const IDS_SPH_Yes As UInteger = 315
    Public Const IDS_SPH_No As UInteger = 316
    Public Const IDS_SPH_InvalidXValue As UInteger = 317
    Public Const IDS_SPH_InvalidYValue As UInteger = 318
    Public Const IDS_SPH_InvalidZValue As UInteger = 319
    Public Const IDS_SPH_InvalidScaleValue As UInteger = 320
    Public Const IDS_SPH_InvalidLocationValue As UInteger = 321
    Public Const IDS_SPH_SpecifyInsertPoint As UInteger = 322
    Public Const IDS_SPH_SpecifyXScaleFactor As UInteger = 323
    Public Const IDS_SPH_RotationForImage As UInteger = 324
    Public Const IDS_SPH_InvalidXrefName As UInteger = 325
    Public Const IDS_SPH_Error As UInteger = 326
    Public Const IDS_SPH_InvalidBlockName As UInteger = 327
    Public Const IDS_SPH_Defined As UInteger = 328
    Public Const IDS_SPH_Redefined As UInteger = 329
    Public Const IDS_SPH_TooSmallObject As UInteger = 330
    Public Const IDS_SPH_TakeAWhile As UInteger = 331
    Public Const IDS_SPH_ToDoThis As UInteger = 332
    Public Const IDS_SPH_SpecifyCorner As UInteger = 333
    Public Const IDS_SPH_OtherCorner As UInteger = 334
    Public Const IDS_SPH_FullyContain As UInteger = 335
    Public Const IDS_SPH_RotationForBlock As UInteger = 336
    Public Const IDS_SPH_SpecifyYScaleOrUseX As UInteger = 337
    Public Const IDS_SPH_RotationForXref As UInteger = 338
    Public Const IDS_SPH_Block As UInteger = 339
    Public Const IDS_SPH_Browse As UInteger = 340
    Public Const IDS_SPH_Path As UInteger = 341
    Public Const IDS_SPH_Options As UInteger = 342
    Public Const IDS_SPH_SpecifyParamOnScreen As UInteger = 343
    Public Const IDS_SPH_InsertionPoint As UInteger = 344
    Public Const IDS_SPH_Scale As UInteger = 345
    Public Const IDS_SPH_Rotation As UInteger = 346
    Public Const IDS_SPH_Angle As UInteger = 347
    Public Const IDS_SPH_Xref As UInteger = 348
    Public Const IDS_SPH_Name As UInteger = 349
    Public Const IDS_SPH_ReferenceType As UInteger = 350
    Public Const IDS_SPH_Attachement As UInteger = 351
    Public Const IDS_SPH_Overlay As UInteger = 352
    Public Const IDS_SPH_SpecifyOnScreen As UInteger = 354
    Public Const IDS_SPH_PathType As UInteger = 355
    Public Const IDS_SPH_Image As UInteger = 356
    Public Const IDS_SPH_Preview As UInteger = 357
    Public Const IDS_SPH_OK As UInteger = 358
    Public Const IDS_SPH_Cancel As UInteger = 359
    Public Const IDS_SPH_Help As UInteger = 360
    Public Const IDS_SPH_SpecifyScaleFactor As UInteger = 361
    Public Const IDS_SPH_ValidBoundary As UInteger = 362
    Public Const IDS_SPH_MustSave As UInteger = 364
    Public Const IDS_SPH_FPath As UInteger = 365
    Public Const IDS_SPH_RPath As UInteger = 366
    Public Const IDS_SPH_NPath As UInteger = 367
    Public Const IDS_SPH_AllImage As UInteger = 368
    Public Const IDS_SPH_AlreadyInDwg As UInteger = 369
    ''' <summary>
    ''' At 370, this is the highest ID in the class.
    ''' </summary>
    Public Const IDS_SPH_SPH As UInteger = 370
End Class
