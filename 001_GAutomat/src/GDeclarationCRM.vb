Partial Public Class GDeclaration

    ''' <summary>
    ''' This is the status of "GCRMOrder.GetReservations(ReservationNumber)". Every possible status is
    ''' described below.
    ''' </summary>
    Public Enum GetReservationsStatus
        ''' <summary>
        ''' Reservation obtained with success. It means that
        '''      - GCRMOrder.CRMOrder is setup with order data (used for debug purpose)
        '''      - SaleInfos is initialized with GSaleInfo each
        '''        corresponding to one ticket to produce. Each is initialized with
        '''        * price category
        '''        * price group
        '''        * ticket
        '''        * usage
        '''        * customer
        '''        * correct products (those are not set to the Sale yet
        '''          with the End method. But the Price of the products is set as it is needed
        '''          by the webshop.
        '''        
        ''' </summary>
        Success = 0

        ''' <summary>
        ''' Reservation number doesn't exist.
        ''' </summary>
        ErrNoExist = 1

        ''' <summary>
        ''' Reservation was canceled. It is not possible to produce it.
        ''' </summary>
        ErrCanceled = 2

        ''' <summary>
        ''' Reservation was already produced. It is not possible to produce it.
        ''' </summary>
        ErrAlreadyProduced = 3

        ''' <summary>
        ''' One of the tickets contained in the reservation is not printable (at least one).
        ''' </summary>
        ErrNotPrintable = 4

        ''' <summary>
        ''' One of the contacts involved in the reservation is not a B2C (??).
        ''' </summary>
        ErrContactNotB2C = 5

        ''' <summary>
        ''' The reservation is too complex.
        ''' </summary>
        ErrTooComplex = 6

        ''' <summary>
        ''' One of the products involved in the reservation was not found.
        ''' </summary>
        ErrProductNotFound = 7

        ''' <summary>
        ''' The profil used for this reservation was not found.
        ''' </summary>
        ErrConsumerCategoryNotFound = 8

        ''' <summary>
        ''' This is returned when no part with a nonzero quantity remains on an unlocked order.
        ''' </summary>
        ErrEmptyReservedOrder = 9
        ''' <summary>
        ''' This is returned as soon as any part has a quantity below zero.
        ''' </summary>
        ErrNegativeQuantity = 10
        ErrUnconsistantQuantity = 11
        ErrInvalidConfirmationNumber = 12

        ''' <summary>
        ''' An invalid product has been processed in GSaleInfo
        ''' </summary>
        ErrInvalidProduct = 98

        ''' <summary>
        ''' The configuration of DTA validity lenth is not set in the Backoffice. Please
        ''' see "Product sold (WebShop anonymous)" in the "Paramètres > Documents" menu
        ''' of the backoffice.
        ''' </summary>
        ErrDTANotConfigured = 99

        ''' <summary>
        ''' &amp;H3E8 to &amp;H3EA are 1000 to 1002. ErrCRMNotConnected is returned when CRM is
        ''' unreachable at the start or once every lookup has failed.
        ''' </summary>
        ErrCRMNotConnected = &H3E8 '1000
        ''' <summary>
        ''' This is returned when no CRM payment type is available, including when the configured
        ''' code is empty.
        ''' </summary>
        ErrCRMPaymentNotDefined = &H3E9    '1001
        ''' <summary>
        ''' This is returned when the client of the order cannot be found in CRM.
        ''' </summary>
        ErrB2CNotFound = &H3EA      '1002
    End Enum
End Class
