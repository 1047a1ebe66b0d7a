-- The example's settings, loaded after src/schema.sql: the company row and the XBarSettings row
-- of station EXAMPLE, with the rules that examples/readings.csv shows turned on.
insert into company (GlobalTrendSetting) values ('N');
insert into XBarSettings (StationNo, PointsOutsideLimitMean, PointsOutsideLimitRange, TrendsUpMean, TrendsDownMean, TrendsRuns, GreaterThanMean, LessThanMean, Runs)
values ('EXAMPLE', 'Y', 'Y', 'Y', 'Y', 3, 'Y', 'Y', 4);
