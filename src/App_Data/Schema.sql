-- The tables behind the recall-kit marking page. Safe to load again: nothing is dropped.
CREATE TABLE IF NOT EXISTS item_master (
    it_code varchar(20) PRIMARY KEY,
    itc_desc varchar(200)
);

CREATE TABLE IF NOT EXISTS station_master (
    stn_slno integer PRIMARY KEY,
    stn_name varchar(100)
);

-- One row per recalled kit batch at one outlet, written by the recall part of the hospital
-- system. A row is marked when rkc_actiontaken is set.
CREATE TABLE IF NOT EXISTS cssd_recallkits (
    rkc_slno serial PRIMARY KEY,
    it_code varchar(20) REFERENCES item_master,
    itc_batchno varchar(50),
    stn_slno integer REFERENCES station_master,
    rkc_qty integer NOT NULL DEFAULT 0,
    rkc_returnedqty integer NOT NULL DEFAULT 0,
    rkc_recallreason varchar(500),
    rkc_recalldate timestamp,
    rkc_actiontaken varchar(500),
    rkc_remarks varchar(500),
    rkc_actuscode varchar(20),
    rkc_actdate timestamp
);
