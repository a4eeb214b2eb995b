-- The POSTMANAGER database: the tables and columns that NearestImporter's SQL and the Nearest
-- service name. It holds no account: add a Company row for each licence.
CREATE TABLE Company (
    COID integer PRIMARY KEY,
    CO_Password varchar(50) NOT NULL,
    CO_NearestCount integer NOT NULL DEFAULT 0,
    CO_NearestList integer NOT NULL DEFAULT 0
);

CREATE TABLE NearestList (
    NLCOID integer NOT NULL,
    NLListID integer NOT NULL,
    NLYourID bigint NOT NULL,
    NLYourData1 varchar(255),
    NLYourData2 varchar(255),
    NLYourData3 varchar(255),
    NLYourData4 varchar(255),
    NLYourData5 varchar(255),
    NLYourData6 varchar(255),
    NLYourData7 varchar(255),
    NLYourData8 varchar(255),
    NLLatitude double precision,
    NLLongitude double precision,
    NLPostCode varchar(8),
    NLDataAdded timestamp,
    NLType varchar(50),
    NLArea varchar(2),
    PRIMARY KEY (NLCOID, NLListID, NLYourID)
);

CREATE TABLE NearestListDate (
    NDCOID integer NOT NULL,
    NDListID integer NOT NULL,
    NDDate timestamp NOT NULL,
    PRIMARY KEY (NDCOID, NDListID)
);

CREATE TABLE NearestTemplate (
    NTCOID integer NOT NULL,
    NTTemplateID integer NOT NULL,
    NTDate timestamp NOT NULL,
    NTHeaderTemplate text,
    NTDetailsTemplate text,
    NTFooterTemplate text,
    NTNextPageURL text,
    NTMapIconsLocation text,
    NTShowTargetPin integer NOT NULL DEFAULT 0,
    NTShowShadowOnPins integer NOT NULL DEFAULT 0,
    NTUseNumberedPins integer NOT NULL DEFAULT 0,
    NTUseTypeFilterPins integer NOT NULL DEFAULT 0,
    NTMapTargetPin_Details text,
    NTTarget_PinIcon_Details text,
    NTIncluded_PinIcon_Details text,
    NTFilteredOut_PinIcon_Details text,
    NTMapTabTemplate1 text,
    NTMapTabTemplate2 text,
    NTMapTabTemplate3 text,
    NTMapTabTemplate4 text,
    NTExtraFlags text,
    PRIMARY KEY (NTCOID, NTTemplateID)
);
