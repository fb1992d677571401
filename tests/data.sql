-- Test data for the service's tests: loaded by the SQL Server stand-in after db/schema.sql.
-- Dates are relative to the moment of loading, so that the data does not age.
INSERT INTO Security_ApiKey (ApiKey, Note, CB, CO, RouteId) VALUES
('key-traveloka-gm', 'Traveloka', 'test', GETDATE(), 'GM'),
('key-traveloka-jr', 'Traveloka', 'test', GETDATE(), 'JR'),
('key-traveloka-gmjr', 'Traveloka', 'test', GETDATE(), 'GM-JR'),
('key-redbus-gm', 'Red Bus', 'test', GETDATE(), 'GM'),
('key-redbus-gmjr', 'Red Bus', 'test', GETDATE(), 'GM-JR'),
('key-redbus-jr', 'Red Bus', 'test', GETDATE(), 'JR'),
('key-tux-gm', 'Tux', 'test', GETDATE(), 'GM'),
('key-tux-jr', 'Tux', 'test', GETDATE(), 'JR');
INSERT INTO Security_AppConfig (ConfigKey, ConfigValue) VALUES
('MaxBookingTime', '120'),
('TravelokaExpirationBookingTime', '60'),
('RedBusExpirationBookingTime', '30'),
('TuxExpirationBookingTime', '45'),
('RedBus_RefundParameterTime_1', '12'),
('RedBus_RefundParameterTime_2', '12-24'),
('RedBus_RefundParameterTime_3', '24'),
('RedBus_RefundParameterPercentage_1', '50'),
('RedBus_RefundParameterPercentage_2', '25'),
('RedBus_RefundParameterPercentage_3', '10'),
('Use DIPASS Gate', 'Yes');
INSERT INTO Administration_City (KodeKota, NamaKota, Region, CB, CO) VALUES
('JKT', 'Jakarta', 'DKI Jakarta', 'test', GETDATE()),
('BDG', 'Bandung', 'Jawa Barat', 'test', GETDATE()),
('SMG', 'Semarang', 'Jawa Tengah', 'test', GETDATE()),
('SBY', 'Surabaya', 'Jawa Timur', 'test', GETDATE()),
('MLG', 'Malang', 'Jawa Timur', 'test', GETDATE()),
('YOG', 'Yogyakarta', 'DI Yogyakarta', 'test', GETDATE()),
('SLO', 'Solo', 'Jawa Tengah', 'test', GETDATE());
INSERT INTO Administration_PickupPoint (KodePickup, PickupPoint, AlamatPickupPoint, CB, CO) VALUES
('P-JKT', 'Jakarta', 'Jl. Sudirman 1', 'test', GETDATE()),
('P-BDG', 'Bandung', 'Jl. Asia Afrika 2', 'test', GETDATE()),
('P-SMG', 'Semarang', 'Jl. Pemuda 3', 'test', GETDATE());
INSERT INTO Administration_DestinationPoint (KodeDestinasi, DestinationPoint, AlamatDestinationPoint, CB, CO) VALUES
('D-SBY', 'Surabaya', 'Terminal Bungurasih', 'test', GETDATE()),
('D-MLG', 'Malang', 'Terminal Arjosari', 'test', GETDATE()),
('D-BDG', 'Bandung', 'Terminal Leuwipanjang', 'test', GETDATE());
INSERT INTO Administration_BusType (KodeTipeBus, NamaTipeBus) VALUES
('EDD-36', 'Double Decker'),
('ESC-26', 'Executive Sleeper Class'),
('EXE-20', 'Executive'),
('SHD-40', 'Super High Deck'),
('MED-30', 'Medium Bus');
INSERT INTO Helper_KodeBangkuBus (KodeTipeBus, KodeBangku) VALUES ('EDD-36', 'E'), ('ESC-26', 'C'), ('EXE-20', 'X'), ('SHD-40', 'S'), ('MED-30', 'M');
INSERT INTO Helper_NoBangkuBus (NoUrut, KodeTipeBus, NoBangku) VALUES
(1, 'EDD-36', '1-A'),
(2, 'EDD-36', '1-B'),
(3, 'EDD-36', '2-A'),
(4, 'EDD-36', '2-B'),
(5, 'EDD-36', '3-A'),
(6, 'EDD-36', '3-B'),
(7, 'EDD-36', '3-C'),
(8, 'EDD-36', '3-D'),
(9, 'EDD-36', '4-A'),
(10, 'EDD-36', '4-B'),
(11, 'EDD-36', '4-C'),
(12, 'EDD-36', '4-D'),
(13, 'EDD-36', '5-A'),
(14, 'EDD-36', '5-B'),
(15, 'EDD-36', '5-C'),
(16, 'EDD-36', '5-D'),
(17, 'EDD-36', '6-A'),
(18, 'EDD-36', '6-B'),
(19, 'EDD-36', '6-C'),
(20, 'EDD-36', '6-D'),
(21, 'EDD-36', '7-A'),
(22, 'EDD-36', '7-B'),
(23, 'EDD-36', '7-C'),
(24, 'EDD-36', '7-D'),
(25, 'EDD-36', '8-A'),
(26, 'EDD-36', '8-B'),
(27, 'EDD-36', '9-A'),
(28, 'EDD-36', '9-B'),
(29, 'EDD-36', '10-A'),
(30, 'EDD-36', '10-B'),
(31, 'EDD-36', '11-A'),
(32, 'EDD-36', '11-B'),
(33, 'EDD-36', 'SE-A'),
(34, 'EDD-36', 'SE-B'),
(35, 'EDD-36', 'SL-A'),
(36, 'EDD-36', 'SL-B'),
(1, 'EXE-20', '1A'),
(2, 'EXE-20', '1B'),
(3, 'EXE-20', '2A'),
(4, 'EXE-20', '2B'),
(5, 'EXE-20', '3A'),
(6, 'EXE-20', '3B'),
(7, 'EXE-20', '4A'),
(8, 'EXE-20', '4B'),
(9, 'EXE-20', '5A'),
(10, 'EXE-20', '5B'),
(11, 'EXE-20', '6A'),
(12, 'EXE-20', '6B'),
(13, 'EXE-20', '7A'),
(14, 'EXE-20', '7B'),
(15, 'EXE-20', '8A'),
(16, 'EXE-20', '8B'),
(17, 'EXE-20', '9A'),
(18, 'EXE-20', '9B'),
(19, 'EXE-20', '10A'),
(20, 'EXE-20', '10B');
INSERT INTO Administration_Bus (KodeBus, KodeTipeBus, KapasitasPenumpang, CB, CO) VALUES ('B-MED', 'MED-30', 30, 'test', GETDATE()), ('B-SHD', 'SHD-40', 40, 'test', GETDATE());
INSERT INTO Administration_RuteLayanan (KodeRute, KodeTipeBus, Origin, Destination, CB, CO) VALUES
('R-EDD', 'EDD-36', 'JKT', 'SBY', 'test', GETDATE()),
('R-ESC', 'ESC-26', 'JKT', 'MLG', 'test', GETDATE()),
('R-EXE', 'EXE-20', 'BDG', 'SBY', 'test', GETDATE()),
('R-SHD', 'SHD-40', 'JKT', 'SBY', 'test', GETDATE()),
('R-JR', 'MED-30', 'YOG', 'SLO', 'test', GETDATE());
INSERT INTO Administration_RuteLayanan_Pickup (KodeRute, KodePickup, NoUrutan, OpenAPI) VALUES
('R-EDD', 'P-BDG', 2, 'Yes'),
('R-EDD', 'P-JKT', 1, 'Yes'),
('R-EDD', 'P-SMG', 3, 'No'),
('R-ESC', 'P-JKT', 1, 'Yes'),
('R-EXE', 'P-BDG', 1, 'Yes'),
('R-SHD', 'P-JKT', 1, 'Yes'),
('R-SHD', 'P-SMG', 2, 'Yes');
INSERT INTO Administration_RuteLayanan_Destination (KodeRute, KodeDestinasi, NoUrutan, OpenAPI) VALUES
('R-EDD', 'D-MLG', 2, 'Yes'),
('R-EDD', 'D-SBY', 1, 'Yes'),
('R-EDD', 'D-BDG', 3, 'Yes'),
('R-ESC', 'D-MLG', 1, 'Yes'),
('R-ESC', 'D-SBY', 2, 'Yes'),
('R-EXE', 'D-SBY', 1, 'Yes'),
('R-SHD', 'D-SBY', 1, 'Yes');
INSERT INTO Administration_AgentRoute (KodeAgen, KodeRute) VALUES ('RDB0000', 'R-ESC');
INSERT INTO Process_Rute (KodeJadwalRute, KodeRute) VALUES ('JR-EDD', 'R-EDD');
INSERT INTO Process_RutePickup (KodeJadwalRute, KodePickup, WaktuBerangkat, NextDay) VALUES ('JR-EDD', 'P-JKT', '19:00', 'No'), ('JR-EDD', 'P-BDG', '22:30', 'No'), ('JR-EDD', 'P-SMG', '23:00', 'No');
INSERT INTO Process_RuteDestination (KodeJadwalRute, KodeDestinasi, WaktuSampai, NextDay) VALUES ('JR-EDD', 'D-SBY', '09:00', 'Yes'), ('JR-EDD', 'D-MLG', '11:15', 'Yes'), ('JR-EDD', 'D-BDG', '23:30', 'No');
-- Schedules: (code, route, bus, departure, status, API, timetable, trip code, price, discount)
INSERT INTO Process_Jadwal (KodePerjalanan, KodeRute, KodeBus, WaktuKeberangkatan, WaktuSampai, Status, OpenAPI, KodeJadwalRute, Tripcode, Harga, PotonganHarga) VALUES
('BS-EDD-1', 'R-EDD', NULL, DATEADD(day, 2, GETDATE()), DATEADD(hour, 12, DATEADD(day, 2, GETDATE())), 'Open', 'Yes', 'JR-EDD', 'GM-EDD', 250000, 10000),
('BS-ESC-1', 'R-ESC', NULL, DATEADD(day, 2, GETDATE()), DATEADD(hour, 12, DATEADD(day, 2, GETDATE())), 'Open', 'Yes', NULL, 'GM-ESC', 300000, 0),
('BS-EXE-1', 'R-EXE', NULL, DATEADD(day, 2, GETDATE()), DATEADD(hour, 12, DATEADD(day, 2, GETDATE())), 'Open', 'Yes', NULL, 'GM-EXE', 400000, 0),
('BS-SHD-1', 'R-SHD', 'B-SHD', DATEADD(day, 3, GETDATE()), DATEADD(hour, 12, DATEADD(day, 3, GETDATE())), 'Open', 'Yes', NULL, 'GM-SHD', 150000, 0),
('BS-SHD-CLOSED', 'R-SHD', 'B-SHD', DATEADD(day, 3, GETDATE()), DATEADD(hour, 12, DATEADD(day, 3, GETDATE())), 'Closed', 'Yes', NULL, 'GM-CLOSED', 150000, 0),
('BS-SHD-NOAPI', 'R-SHD', 'B-SHD', DATEADD(day, 3, GETDATE()), DATEADD(hour, 12, DATEADD(day, 3, GETDATE())), 'Open', 'No', NULL, 'GM-NOAPI', 150000, 0),
('BS-SHD-SOON', 'R-SHD', 'B-SHD', DATEADD(minute, 30, GETDATE()), DATEADD(hour, 12, DATEADD(minute, 30, GETDATE())), 'Open', 'Yes', NULL, 'GM-SOON', 150000, 0),
('BS-SHD-2', 'R-SHD', 'B-SHD', DATEADD(day, 4, GETDATE()), DATEADD(hour, 12, DATEADD(day, 4, GETDATE())), 'Open', 'Yes', NULL, 'GM-SHD', 150000, 0),
('BJR-MED-2', 'R-JR', 'B-MED', DATEADD(day, 5, GETDATE()), DATEADD(hour, 12, DATEADD(day, 5, GETDATE())), 'Open', 'Yes', NULL, 'JR-MED', 120000, 20000),
('BJR-MED-1', 'R-JR', 'B-MED', DATEADD(day, 2, GETDATE()), DATEADD(hour, 12, DATEADD(day, 2, GETDATE())), 'Open', 'Yes', NULL, 'JR-MED', 120000, 20000),
('BS-RB-5H', 'R-ESC', NULL, DATEADD(hour, 5, GETDATE()), DATEADD(hour, 12, DATEADD(hour, 5, GETDATE())), 'Open', 'No', NULL, 'RB-5H', 200000, 0),
('BS-RB-18H', 'R-ESC', NULL, DATEADD(hour, 18, GETDATE()), DATEADD(hour, 12, DATEADD(hour, 18, GETDATE())), 'Open', 'No', NULL, 'RB-18H', 200000, 0),
('BS-RB-50H', 'R-ESC', NULL, DATEADD(hour, 50, GETDATE()), DATEADD(hour, 12, DATEADD(hour, 50, GETDATE())), 'Open', 'No', NULL, 'RB-50H', 200000, 0),
('BS-RB-PAST', 'R-ESC', NULL, DATEADD(day, -1, GETDATE()), DATEADD(hour, 12, DATEADD(day, -1, GETDATE())), 'Open', 'No', NULL, 'RB-PAST', 200000, 0);
-- Tickets: (ticket, schedule, seat, name, booking, status, agent, scanned)
INSERT INTO Process_Tiket (KodeTiket, KodePerjalanan, NomorBangku, NamaPenumpang, NoHP, Harga, ScanTiket, KodePickup, KodeDestinasi, KodeAgen, Refund, CB, CO, BookingId, BookingStatus, IdentityNo, IdentityType) VALUES
('KT-BOOKED', 'BS-SHD-1', 'S1', 'Ani', '0812000', 200000, 'No', 'P-JKT', 'D-MLG', 'TRA0000', 'No', 'TRA0000', GETDATE(), 'BO-BOOKED', 'BOOKED', '3171000', 'KTP'),
('KT-BOOKED2', 'BS-SHD-1', 'S3', 'Adi', '0812000', 200000, 'No', 'P-JKT', 'D-MLG', 'TRA0000', 'No', 'TRA0000', GETDATE(), 'BO-BOOKED2', 'BOOKED', '3171000', 'KTP'),
('KT-REFUSED-1', 'BS-SHD-1', 'S5', 'Nina', '0812000', 200000, 'No', 'P-JKT', 'D-MLG', 'TRA0000', 'No', 'TRA0000', GETDATE(), 'BO-REFUSED', 'BOOKED', '3171000', 'KTP'),
('KT-REFUSED-2', 'BS-SHD-1', 'S6', 'Oki', '0812000', 200000, 'No', 'P-JKT', 'D-MLG', 'TRA0000', 'No', 'TRA0000', GETDATE(), 'BO-REFUSED', 'BOOKED', '3171000', 'KTP'),
('KT-SHD2-C', 'BS-SHD-2', 'KT-SHD2-C', 'Lina', '0812000', 200000, 'No', 'P-JKT', 'D-SBY', 'TRA0000', 'No', 'TRA0000', GETDATE(), 'BO-SHD2-C', 'CANCELLED', '3171000', 'KTP'),
('KT-SHD2-I', 'BS-SHD-2', 'S4', 'Mira', '0812000', 200000, 'No', 'P-JKT', 'D-SBY', 'TRA0000', 'No', 'TRA0000', GETDATE(), 'BO-SHD2-I', 'ISSUED', '3171000', 'KTP'),
('KT-ISSUED', 'BS-SHD-1', 'S2', 'Budi', '0812000', 200000, 'No', 'P-JKT', 'D-MLG', 'TRA0000', 'No', 'TRA0000', GETDATE(), 'BO-ISSUED', 'ISSUED', '3171000', 'KTP'),
('KT-CANCELLED', 'BS-SHD-1', 'KT-CANCELLED', 'Citra', '0812000', 200000, 'No', 'P-JKT', 'D-MLG', 'TRA0000', 'No', 'TRA0000', GETDATE(), 'BO-CANCELLED', 'CANCELLED', '3171000', 'KTP'),
('KT-RB-5H', 'BS-RB-5H', 'C3', 'Dewi', '0812000', 200000, 'No', 'P-JKT', 'D-MLG', 'RDB0000', 'No', 'RDB0000', GETDATE(), 'BO-RB-5H', 'ISSUED', '3171000', 'KTP'),
('KT-RB-18H', 'BS-RB-18H', 'C4', 'Eko', '0812000', 200000, 'No', 'P-JKT', 'D-MLG', 'RDB0000', 'No', 'RDB0000', GETDATE(), 'BO-RB-18H', 'ISSUED', '3171000', 'KTP'),
('KT-RB-50H', 'BS-RB-50H', 'C5', 'Fajar', '0812000', 200000, 'No', 'P-JKT', 'D-MLG', 'RDB0000', 'No', 'RDB0000', GETDATE(), 'BO-RB-50H', 'ISSUED', '3171000', 'KTP'),
('KT-RB-PAST', 'BS-RB-PAST', 'C6', 'Gita', '0812000', 200000, 'No', 'P-JKT', 'D-MLG', 'RDB0000', 'No', 'RDB0000', GETDATE(), 'BO-RB-PAST', 'ISSUED', '3171000', 'KTP'),
('KT-RB-SCAN', 'BS-RB-50H', 'C7', 'Hadi', '0812000', 200000, 'Yes', 'P-JKT', 'D-MLG', 'RDB0000', 'No', 'RDB0000', GETDATE(), 'BO-RB-SCAN', 'ISSUED', '3171000', 'KTP'),
('KT-RB-BOOKED', 'BS-RB-50H', 'C8', 'Indah', '0812000', 200000, 'No', 'P-JKT', 'D-MLG', 'RDB0000', 'No', 'RDB0000', GETDATE(), 'BO-RB-BOOKED', 'BOOKED', '3171000', 'KTP'),
('KT-RB-NOGATE', 'BS-RB-50H', 'C9', 'Joko', '0812000', 200000, 'No', 'P-JKT', 'D-MLG', 'RDB0000', 'No', 'RDB0000', GETDATE(), 'BO-RB-NOGATE', 'ISSUED', '3171000', 'KTP'),
('KT-RB-GATEDOWN', 'BS-RB-50H', 'C10', 'Kiki', '0812000', 200000, 'No', 'P-JKT', 'D-MLG', 'RDB0000', 'No', 'RDB0000', GETDATE(), 'BO-RB-GATEDOWN', 'ISSUED', '3171000', 'KTP');
