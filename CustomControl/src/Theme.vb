''' <summary>
''' Holds three enumerations of drawing options: where an image sits, a button's state and how text
''' is aligned. Many ImagePosition names are aliases set equal to another member, so the two compare
''' equal and share one stored number.
''' </summary>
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
        ''' <summary>
        ''' A member after an explicit value counts on from that value: eImageAbove is 9,
        ''' ImageInPlaceOfText is 14 so that no member takes 13, and ITP_BOTTOM becomes 15.
        ''' </summary>
        eImageAbove = ImageAbove
        ImageInPlaceOfText = 14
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
        eImageLeft = Image_left
        ImageUpTextDown = 33
        eCentre = Centre
        Right = eRight
        eBackground = Background
        RightInside = 37
        ImageCenter
        NoImage
        ImageCentreTextBottom
        ''' <summary>
        ''' FullButton through TopOfText reuse the values 3 to 7, so ImagePositionFullButton (20)
        ''' does not equal FullButton (3).
        ''' </summary>
        FullButton = FULL_BUTTON
        LeftOfText = LEFT_OF_TEXT
        RightOfText = RIGHT_OF_TEXT
        CentreNoSizing = CENTRE_NO_SIZING
        TopOfText = TOP_OF_TEXT
        eTextWithImage = 46
    End Enum

    Public Enum States
        cNormal
        Sticky
        eOff
        ButtonPressed
        eDown
    End Enum

    Public Enum TextAlignment
        ''' <summary>
        ''' Center is 0 and CENTRE is 2, so these names are different values.
        ''' </summary>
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
