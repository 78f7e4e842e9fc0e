-- Table written by Banjo_DBManager.LogTagObservation (catalog AF on the tracking SQL Server,
-- "GlxyTrk DB"): one row per tag observation. The columns are the 14 of its INSERT, typed for
-- what the code passes: the bank summaries are 16-bit unsigned values (0-65535), hence int; the
-- EPC part is at most 16 hex digits; the bank columns and their flags are NULL for observations
-- that are neither EVXA96 nor VALVE128.
CREATE TABLE banjo_TagObservations (
    ObservationDate   datetime2     NOT NULL,
    RFIDTID           nvarchar(64)  NOT NULL,
    Valid             bit           NOT NULL,
    UserBank          int           NULL,
    TIDBank           int           NULL,
    ReservedBank      int           NULL,
    EPCBank           nvarchar(16)  NULL,
    UserBankValid     bit           NULL,
    TIDBankValid      bit           NULL,
    ReservedBankValid bit           NULL,
    EPCBankValid      bit           NULL,
    Antenna           int           NOT NULL,
    AntennaValid      bit           NOT NULL,
    ErrorCode         int           NOT NULL
);
