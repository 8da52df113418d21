Public Class Theme
    Public Enum ImagePosition
        Middle
        ImageOnTheFarLeft
        Centre
        FULL_BUTTON
        LEFT_OF_TEXT
        RIGHT_OF_TEXT
        CENTRE_NO_SIZING
        TOP_OF_TEXT
        eRight
        ImageAbove
        Image_left
        Top
        xImageOnly
        eImageAbove
        ImageInPlaceOfText
        ITP_BOTTOM
        POS_CENTER
        CentreMiddle
        Center
        left
        ImagePositionFullButton
        ImagePositionLeftOfText
        ImagePositionRightOfText
        ImagePositionCentreNoSizing
        ImagePositionTopOfText
        image_Above_Top
        Background
        fsCentre
        KeyWithBitmapPictureBelow
        Above
        BkGround
        eCaption
        eImageLeft
        ImageUpTextDown
        eCentre
        Right
        eBackground
        RightInside
        ImageCenter
        NoImage
        ImageCentreTextBottom
        FullButton
        LeftOfText
        RightOfText
        CentreNoSizing
        TopOfText
        eTextWithImage
    End Enum

    Public Enum States
        cNormal
        Sticky
        eOff
        ButtonPressed
        eDown
    End Enum

    Public Enum TextAlignment
        Center
        TextIsLeft
        CENTRE
        LEFT
        RIGHT
        eTextTopLeft
        eTextCenterLeft
        MiddleCenter
        eMiddleCentre
        Unknown
    End Enum
End Class
