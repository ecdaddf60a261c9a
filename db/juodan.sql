-- Tables of the main database (config.txt): the checked data that Form4 stores, and the
-- distance markers that Form4.getMarkName reads.
CREATE TABLE IF NOT EXISTS judan_kiso2 (
    ksn_id bigint, year integer, kyori double precision, kyori_name text, ryusin double precision,
    kui_l double precision, kui_r double precision, teibo_l double precision, teibo_r double precision,
    saisin_kasho double precision, heikin_kasho double precision,
    sokuryo_date integer, gyomu_no bigint, toroku_date date
);

CREATE TABLE IF NOT EXISTS judan_kozo2 (
    ksn_id bigint, year integer, kyori double precision, kyori_name text, kubun text,
    kyori_from_hyo double precision, kozo_name text, hyoko double precision,
    sokuryo_date integer, gyomu_no bigint, toroku_date date
);

CREATE TABLE IF NOT EXISTS odan2 (
    ksn_id bigint, year integer, kyori double precision, kyori_name text, bunpa integer,
    ryusin double precision, kyori_kui_l double precision, kyori_kui_r double precision,
    mizugiwa_kui_l double precision, mizugiwa_kui_r double precision, sokuten_su integer,
    norijiri_l double precision, teinai_heikin_l double precision,
    norijiri_r double precision, teinai_heikin_r double precision,
    kozo_flag integer, sokuryo_date integer, sokuten_xy text, gyomu_no bigint, toroku_date date,
    kozo_name text, toei_haba double precision, kyokyaku_su integer,
    sekidaka double precision, seki_tentan double precision, seki_haba double precision,
    joryu_kobai double precision, karyu_kobai double precision,
    rakusa double precision, haba double precision,
    sen_toei_haba double precision, sen_kyokyaku_len double precision,
    keta_thick double precision, keta_len double precision, sen_kyokyaku_su integer
);

CREATE TABLE IF NOT EXISTS kyorihyo (
    riv_id bigint, sb_name text, of_name text, kankatsu text, riv_name text,
    kyori_name text, kyori double precision, bunpa integer
);
