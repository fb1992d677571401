-- The database the service reads and writes (SQL Server). Batches are separated by GO.

CREATE TABLE Security_ApiKey (
    Id int IDENTITY(1,1) NOT NULL PRIMARY KEY,
    ApiKey varchar(100) NULL,
    Note varchar(50) NULL,
    CB varchar(50) NULL,
    CO datetime NULL,
    RouteId varchar(10) NULL
);
CREATE TABLE Security_AppConfig (
    ConfigKey varchar(100) NOT NULL PRIMARY KEY,
    ConfigValue varchar(500) NULL,
    AvailableValue varchar(500) NULL
);
CREATE TABLE Administration_City (
    KodeKota varchar(20) NOT NULL PRIMARY KEY,
    NamaKota varchar(100) NULL,
    Region varchar(100) NULL,
    CB varchar(50) NOT NULL,
    CO datetime NOT NULL,
    MB varchar(50) NULL,
    MO datetime NULL
);
CREATE TABLE Administration_PickupPoint (
    KodePickup varchar(20) NOT NULL PRIMARY KEY,
    PickupPoint varchar(100) NOT NULL,
    AlamatPickupPoint varchar(255) NOT NULL,
    DetailKontak varchar(100) NULL,
    NamaPIC varchar(100) NULL,
    CB varchar(50) NOT NULL,
    CO datetime NOT NULL,
    MB varchar(50) NULL,
    MO datetime NULL
);
CREATE TABLE Administration_DestinationPoint (
    KodeDestinasi varchar(20) NOT NULL PRIMARY KEY,
    DestinationPoint varchar(100) NOT NULL,
    AlamatDestinationPoint varchar(255) NOT NULL,
    DetailKontak varchar(100) NULL,
    NamaPIC varchar(100) NULL,
    CB varchar(50) NOT NULL,
    CO datetime NOT NULL,
    MB varchar(50) NULL,
    MO datetime NULL
);
CREATE TABLE Administration_BusType (
    KodeTipeBus varchar(20) NOT NULL PRIMARY KEY,
    NamaTipeBus varchar(100) NULL
);
CREATE TABLE Administration_Bus (
    KodeBus varchar(20) NOT NULL PRIMARY KEY,
    KodeTipeBus varchar(20) NULL,
    NoPlatKendaraan varchar(20) NULL,
    TanggalBeli datetime NULL,
    KapasitasPenumpang int NULL,
    KapasitasBagasi int NULL,
    Merk varchar(50) NULL,
    HakKepemilikan varchar(50) NULL,
    TanggalSTNK datetime NULL,
    Status varchar(20) NULL,
    CB varchar(50) NOT NULL,
    CO datetime NOT NULL,
    MB varchar(50) NULL,
    MO datetime NULL,
    KilometerAkhir int NULL
);
CREATE TABLE Administration_RuteLayanan (
    KodeRute varchar(20) NOT NULL PRIMARY KEY,
    KodeTipeBus varchar(20) NOT NULL,
    Origin varchar(20) NOT NULL,
    Destination varchar(20) NOT NULL,
    HargaRekomendasi decimal(18,2) NULL,
    PotonganHarga decimal(18,2) NULL,
    Catatan varchar(255) NULL,
    Catatan2 varchar(255) NULL,
    LamaPerjalanan datetime NULL,
    UangMakan decimal(18,2) NULL,
    UangBekal decimal(18,2) NULL,
    CB varchar(50) NOT NULL,
    CO datetime NOT NULL,
    MB varchar(50) NULL,
    MO datetime NULL
);
CREATE TABLE Administration_RuteLayanan_Pickup (
    KodeRute varchar(20) NOT NULL,
    KodePickup varchar(20) NOT NULL,
    NoUrutan int NOT NULL,
    OpenAPI varchar(3) NOT NULL,
    PRIMARY KEY (KodeRute, KodePickup)
);
CREATE TABLE Administration_RuteLayanan_Destination (
    KodeRute varchar(20) NOT NULL,
    KodeDestinasi varchar(20) NOT NULL,
    NoUrutan int NOT NULL,
    OpenAPI varchar(3) NOT NULL,
    PRIMARY KEY (KodeRute, KodeDestinasi)
);
CREATE TABLE Administration_AgentRoute (
    KodeAgen varchar(20) NOT NULL,
    KodeRute varchar(20) NOT NULL,
    PRIMARY KEY (KodeAgen, KodeRute)
);
CREATE TABLE Helper_KodeBangkuBus (
    KodeTipeBus varchar(20) NOT NULL PRIMARY KEY,
    KodeBangku varchar(10) NULL
);
CREATE TABLE Helper_NoBangkuBus (
    NoUrut int NOT NULL,
    KodeTipeBus varchar(20) NOT NULL,
    NoBangku varchar(10) NULL,
    PRIMARY KEY (KodeTipeBus, NoUrut)
);
-- A schedule's route timetable: each pickup's departure and each drop-off's arrival time (HH:mm).
CREATE TABLE Process_Rute (
    KodeJadwalRute varchar(20) NOT NULL PRIMARY KEY,
    KodeRute varchar(20) NOT NULL
);
CREATE TABLE Process_RutePickup (
    KodeJadwalRute varchar(20) NOT NULL,
    KodePickup varchar(20) NOT NULL,
    WaktuBerangkat varchar(5) NOT NULL,
    NextDay varchar(3) NOT NULL,
    PRIMARY KEY (KodeJadwalRute, KodePickup)
);
CREATE TABLE Process_RuteDestination (
    KodeJadwalRute varchar(20) NOT NULL,
    KodeDestinasi varchar(20) NOT NULL,
    WaktuSampai varchar(5) NOT NULL,
    NextDay varchar(3) NOT NULL,
    PRIMARY KEY (KodeJadwalRute, KodeDestinasi)
);
CREATE TABLE Process_Jadwal (
    KodePerjalanan varchar(30) NOT NULL PRIMARY KEY,
    KodeRute varchar(20) NOT NULL,
    KodeBus varchar(20) NULL,
    KodeDriver varchar(20) NULL,
    KodeKenek varchar(20) NULL,
    WaktuKeberangkatan datetime NULL,
    WaktuSampai datetime NULL,
    Catatan varchar(255) NULL,
    KodeDriver2 varchar(20) NULL,
    Status varchar(20) NULL,
    CB varchar(50) NULL,
    CO datetime NULL,
    MB varchar(50) NULL,
    MO datetime NULL,
    OpenAPI varchar(3) NULL,
    KodeJadwalRute varchar(20) NULL,
    Tripcode varchar(30) NULL,
    KodeRestoran varchar(20) NULL,
    WaktuTibaRestoran datetime NULL,
    Harga decimal(18,2) NULL,
    PotonganHarga decimal(18,2) NULL
);
-- One row a seat sold. A cancelled ticket's NomorBangku is set to its KodeTiket, freeing the seat.
CREATE TABLE Process_Tiket (
    KodeTiket varchar(50) NOT NULL,
    KodePerjalanan varchar(30) NOT NULL,
    NomorBangku varchar(50) NOT NULL,
    NamaPenumpang varchar(100) NULL,
    NoHP varchar(30) NULL,
    Harga decimal(18,2) NULL,
    ScanTiket varchar(3) NULL,
    TanggalScan datetime NULL,
    ScanTiketBy varchar(50) NULL,
    KodePickup varchar(20) NULL,
    KodeDestinasi varchar(20) NULL,
    KodeAgen varchar(20) NULL,
    ScanCheckPoint varchar(3) NULL,
    TanggalScanCP datetime NULL,
    ScanCheckPointBy varchar(50) NULL,
    ScanKuponMakan varchar(3) NULL,
    TanggalScanKM datetime NULL,
    ScanKuponMakanBy varchar(50) NULL,
    Refund varchar(3) NULL,
    CB varchar(50) NULL,
    CO datetime NULL,
    MB varchar(50) NULL,
    MO datetime NULL,
    BookingId varchar(50) NULL,
    BookingStatus varchar(20) NULL,
    IdentityNo varchar(50) NULL,
    IdentityType varchar(20) NULL,
    PRIMARY KEY (KodePerjalanan, NomorBangku)
);
CREATE TABLE Process_Refund (
    KodeRefund varchar(20) NOT NULL PRIMARY KEY,
    KodePerjalanan varchar(30) NOT NULL,
    NomorBangku varchar(50) NOT NULL,
    NamaPenumpang varchar(100) NULL,
    NoHP varchar(30) NULL,
    Harga decimal(18,2) NULL,
    KodePickup varchar(20) NULL,
    KodeDestinasi varchar(20) NULL,
    KodeAgen varchar(20) NULL,
    RefundValue decimal(18,2) NULL,
    Confirmed varchar(3) NULL,
    ConfirmedBy varchar(50) NULL,
    ConfirmedOn datetime NULL,
    CB varchar(50) NULL,
    CO datetime NULL,
    MB varchar(50) NULL,
    MO datetime NULL
);
GO

-- Open, API-enabled schedules, one row for each API pickup and drop-off pair of the route.
-- Pickup and Destinasi are the city codes of the points (the city named as the point).
CREATE VIEW dbo.ViewJadwal AS
SELECT J.KodePerjalanan, J.KodeRute, J.Tripcode, R.KodeTipeBus,
       CAST(RIGHT(R.KodeTipeBus, 2) AS int) KapasitasPenumpang,
       FORMAT(J.WaktuKeberangkatan, 'yyyy-MM-dd') TanggalBerangkat,
       ISNULL(RP.WaktuBerangkat, FORMAT(J.WaktuKeberangkatan, 'HH:mm')) WaktuBerangkat,
       ISNULL(FORMAT(CASE WHEN RD.NextDay = 'Yes' THEN DATEADD(day, 1, J.WaktuKeberangkatan) WHEN RD.NextDay = 'No' THEN J.WaktuKeberangkatan END, 'yyyy-MM-dd'),
              FORMAT(J.WaktuSampai, 'yyyy-MM-dd')) TanggalSampai,
       ISNULL(RD.WaktuSampai, FORMAT(J.WaktuSampai, 'HH:mm')) WaktuSampai,
       ISNULL(J.Harga, 0) - ISNULL(J.PotonganHarga, 0) Harga,
       LP.KodePickup, PC.KodeKota Pickup, LD.KodeDestinasi, DC.KodeKota Destinasi
FROM Process_Jadwal J
INNER JOIN Administration_RuteLayanan R ON R.KodeRute = J.KodeRute
INNER JOIN Administration_RuteLayanan_Pickup LP ON LP.KodeRute = J.KodeRute AND LP.OpenAPI = 'Yes'
INNER JOIN Administration_PickupPoint PP ON PP.KodePickup = LP.KodePickup
INNER JOIN Administration_City PC ON PC.NamaKota = PP.PickupPoint
INNER JOIN Administration_RuteLayanan_Destination LD ON LD.KodeRute = J.KodeRute AND LD.OpenAPI = 'Yes'
INNER JOIN Administration_DestinationPoint DP ON DP.KodeDestinasi = LD.KodeDestinasi
INNER JOIN Administration_City DC ON DC.NamaKota = DP.DestinationPoint
LEFT JOIN Process_RutePickup RP ON RP.KodeJadwalRute = J.KodeJadwalRute AND RP.KodePickup = LP.KodePickup
LEFT JOIN Process_RuteDestination RD ON RD.KodeJadwalRute = J.KodeJadwalRute AND RD.KodeDestinasi = LD.KodeDestinasi
WHERE J.OpenAPI = 'Yes' AND J.Status = 'Open'
GO

-- Every schedule with its base seat class; RN numbers the departures of one trip code in time order.
CREATE VIEW dbo.View_Jadwal AS
SELECT J.KodePerjalanan, J.KodeRute, J.KodeBus, J.KodeDriver, J.KodeKenek, J.WaktuKeberangkatan, J.WaktuSampai,
       J.Catatan, J.KodeDriver2, J.Status, J.CB, J.CO, J.MB, J.MO, J.OpenAPI, J.KodeJadwalRute, J.Tripcode,
       J.KodeRestoran, J.WaktuTibaRestoran, J.Harga, J.PotonganHarga,
       CASE WHEN R.KodeTipeBus = 'EXE-20' THEN 'SLEEPER' ELSE 'REGULER' END TipeBangku,
       ROW_NUMBER() OVER (PARTITION BY J.Tripcode ORDER BY J.WaktuKeberangkatan) RN
FROM Process_Jadwal J
INNER JOIN Administration_RuteLayanan R ON R.KodeRute = J.KodeRute
GO

-- The price of each seat class of a schedule, for each pickup and drop-off point pair of its route
-- and for the route's own origin and destination cities. EDD-36 sells REGULER, EXECUTIVE and
-- SLEEPER seats, ESC-26 REGULER and SLEEPER, EXE-20 SLEEPER, any other bus type REGULER; every
-- class is sold at the schedule's price less its discount.
CREATE VIEW dbo.ViewSchedulePrice AS
SELECT J.KodePerjalanan, ISNULL(C.TipeBangku, 'REGULER') TipeBangku, J.KodeRute, R.KodeTipeBus,
       P.KodePickup, P.KodeDestinasi, ISNULL(J.Harga, 0) - ISNULL(J.PotonganHarga, 0) Harga
FROM Process_Jadwal J
INNER JOIN Administration_RuteLayanan R ON R.KodeRute = J.KodeRute
INNER JOIN (SELECT LP.KodeRute, LP.KodePickup, LD.KodeDestinasi
            FROM Administration_RuteLayanan_Pickup LP
            INNER JOIN Administration_RuteLayanan_Destination LD ON LD.KodeRute = LP.KodeRute
            UNION
            SELECT KodeRute, Origin, Destination FROM Administration_RuteLayanan) P ON P.KodeRute = J.KodeRute
LEFT JOIN (SELECT 'EDD-36' KodeTipeBus, 'REGULER' TipeBangku
           UNION ALL SELECT 'EDD-36', 'EXECUTIVE'
           UNION ALL SELECT 'EDD-36', 'SLEEPER'
           UNION ALL SELECT 'ESC-26', 'REGULER'
           UNION ALL SELECT 'ESC-26', 'SLEEPER'
           UNION ALL SELECT 'EXE-20', 'SLEEPER') C ON C.KodeTipeBus = R.KodeTipeBus
GO

-- Seats left on a schedule: the bus type's capacity (the last two characters of its code) less
-- the tickets that still hold a seat.
CREATE FUNCTION dbo.GETLEFTSEAT(@KodePerjalanan varchar(30)) RETURNS int AS
BEGIN
    RETURN (SELECT CAST(RIGHT(R.KodeTipeBus, 2) AS int)
                   - (SELECT COUNT(*) FROM Process_Tiket T WHERE T.KodePerjalanan = J.KodePerjalanan AND T.NomorBangku <> T.KodeTiket)
            FROM Process_Jadwal J INNER JOIN Administration_RuteLayanan R ON R.KodeRute = J.KodeRute
            WHERE J.KodePerjalanan = @KodePerjalanan)
END
GO

-- Seats left on a schedule for an agent; every agent sells from the same seats.
CREATE FUNCTION dbo.GETLEFTSEATNEW(@KodePerjalanan varchar(30), @KodeAgen varchar(20)) RETURNS int AS
BEGIN
    RETURN (SELECT dbo.GETLEFTSEAT(@KodePerjalanan))
END
GO

-- The price of a schedule between two cities: the schedule's price less its discount.
CREATE FUNCTION dbo.GETPRICEAPI(@KodePerjalanan varchar(30), @Pickup varchar(20), @Destinasi varchar(20)) RETURNS decimal(18,2) AS
BEGIN
    RETURN (SELECT ISNULL(Harga, 0) - ISNULL(PotonganHarga, 0) FROM Process_Jadwal WHERE KodePerjalanan = @KodePerjalanan)
END
GO
