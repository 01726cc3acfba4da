CREATE TABLE ninja_schemes (
    GUID TEXT PRIMARY KEY
);

CREATE TABLE ninja_params (
    GUID TEXT PRIMARY KEY,
    SchemeGUID TEXT,
    ParamsType INTEGER,
    Active INTEGER,
    params TEXT NOT NULL DEFAULT '',
    params_enc TEXT
);
