-- The database that SaveReadings reads and writes, in its plainest working form for PostgreSQL,
-- which stands in for the original SQL server. Flags hold 'Y' or 'N'; run lengths and run counts
-- default to 0, since the code compares them without a null check.

create table company (
    GlobalTrendSetting varchar(1)
);

create table XBarSettings (
    StationNo varchar(50) primary key,
    CpkLimit float,
    PpkLimit float,
    LevelOneMandatory varchar(1) not null default 'N',
    LevelTwoMandatory varchar(1) not null default 'N',
    PointsOutsideLimitMean varchar(1) not null default 'N',
    PointsOutsideLimitRange varchar(1) not null default 'N',
    TrendsUpMean varchar(1) not null default 'N',
    TrendsDownMean varchar(1) not null default 'N',
    TrendsUpRange varchar(1) not null default 'N',
    TrendsDownRange varchar(1) not null default 'N',
    TrendsUpMeanLevel2 varchar(1) not null default 'N',
    TrendsDownMeanLevel2 varchar(1) not null default 'N',
    TrendsUpRangeLevel2 varchar(1) not null default 'N',
    TrendsDownRangeLevel2 varchar(1) not null default 'N',
    GreaterThanMean varchar(1) not null default 'N',
    LessThanMean varchar(1) not null default 'N',
    GreaterThanMeanRange varchar(1) not null default 'N',
    LessThanMeanRange varchar(1) not null default 'N',
    GreaterThanMeanLevel2 varchar(1) not null default 'N',
    LessThanMeanLevel2 varchar(1) not null default 'N',
    GreaterThanMeanRangeLevel2 varchar(1) not null default 'N',
    LessThanMeanRangeLevel2 varchar(1) not null default 'N',
    MiddleThirdMean varchar(1) not null default 'N',
    MiddleThirdRange varchar(1) not null default 'N',
    ZoneAMean varchar(1) not null default 'N',
    ZoneBMean varchar(1) not null default 'N',
    ZoneCMean varchar(1) not null default 'N',
    ZoneARange varchar(1) not null default 'N',
    ZoneBRange varchar(1) not null default 'N',
    ZoneCRange varchar(1) not null default 'N',
    TrendsRuns int not null default 0,
    TrendsRunsLevel2 int not null default 0,
    Runs int not null default 0,
    RunsLevel2 int not null default 0,
    RaisePpkTrend varchar(1) not null default 'N'
);

create table Trends (
    Trend int primary key,
    CustomisedMessage varchar(255)
);

create table JobSample (
    JobSerialNo int not null,
    MachineNo varchar(50) not null,
    PartParaCode varchar(50) not null,
    SampleNo int not null,
    XBar float,
    SampleRange float,
    StdDeviation float,
    HomogenizationInd varchar(1) not null default 'N',
    primary key (JobSerialNo, MachineNo, PartParaCode, SampleNo)
);

create table TrendForXBar (
    WorkOrderNo varchar(50),
    JobStartDate date,
    StationNo varchar(50),
    WorkOrderDate date,
    PartNo varchar(50),
    ProcessCode varchar(50),
    JobSerialNo int,
    BatchNo varchar(50),
    MachineNo varchar(50),
    PartParaCode varchar(50),
    JobStartTime varchar(20),
    UpMeanRuns int not null default 0,
    DownMeanRuns int not null default 0,
    UpRangeRuns int not null default 0,
    DownRangeRuns int not null default 0,
    GreaterThanMeanRuns int not null default 0,
    LessThanMeansRuns int not null default 0,
    GreaterThanRangeRuns int not null default 0,
    LessThanRangeRuns int not null default 0
);

create table CorrectiveAction (
    WorkOrderNo varchar(50),
    JobStartDate date,
    StationNo varchar(50),
    WorkOrderDate date,
    PartNo varchar(50),
    ProcessCode varchar(50),
    JobSerialNo int,
    BatchNo varchar(50),
    MachineNo varchar(50),
    PartParaCode varchar(50),
    JobStartTime varchar(20),
    Levels int,
    Trend int,
    SampleNo int,
    SampleDate date,
    SampleTime varchar(20),
    Manned varchar(1),
    TrendSampleNos varchar(255)
);

insert into Trends (Trend, CustomisedMessage) values
    (1, 'Mean outside the specification limits'),
    (2, 'Mean outside the control limits'),
    (3, 'Range outside the control limits'),
    (4, 'Rising run of means'),
    (5, 'Falling run of means'),
    (6, 'Rising run of ranges'),
    (7, 'Falling run of ranges'),
    (8, 'Run of means above the centre line'),
    (9, 'Run of means below the centre line'),
    (10, 'Run of ranges above the centre line'),
    (11, 'Run of ranges below the centre line'),
    (12, 'Means in the middle third'),
    (13, 'Ranges in the middle third'),
    (14, 'Means in zone C plus'),
    (15, 'Means in zone C minus'),
    (16, 'Means in zone B plus'),
    (17, 'Means in zone B minus'),
    (18, 'Means in zone A plus'),
    (19, 'Means in zone A minus'),
    (20, 'Ranges in zone C plus'),
    (21, 'Ranges in zone C minus'),
    (22, 'Ranges in zone B plus'),
    (23, 'Ranges in zone B minus'),
    (24, 'Ranges in zone A plus'),
    (25, 'Ranges in zone A minus'),
    (26, 'Ppk below its limit'),
    (27, 'Message for the operator: '),
    (28, 'Cpk below its limit');
