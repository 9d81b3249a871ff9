-- Sample head-office data for the stand-in server (company 1): what start-up needs and a few
-- products, suppliers and stores, so that each job has something to work on.
INSERT INTO SYSTM (KAISYA, HASU, TADENGYO, IDDENGYO, SIDENGYO) VALUES (1, 0, 10, 10, 10);
INSERT INTO TENPO (KAISYA, CD, NM) VALUES (1, 1, '本店'), (1, 2, '駅前店'), (1, 12, '港店');
INSERT INTO BUMON (KAISYA, CD, NM, URITAX, SIRTAX, IKUBN, TAXNO, GRUP, SIZEKUBN, GENKARITU, BUDUMIP, BUDUMIKIN)
  VALUES (1, 10, '食品', 1, 1, 0, 1, 1, 6, 70, 0, 0), (1, 20, '雑貨', 1, 1, 0, 1, 1, 6, 60, 0, 0);
INSERT INTO MAKER (KAISYA, CD, NM) VALUES (1, 1, '山田製菓'), (1, 2, '川村物産');
INSERT INTO SIIRE (KAISYA, CD, NM, TAXCOMP, TAXKUBN, DKEI_COMP, UKEI_COMP, CYOUAI, SOUGAKU, HAHOU, HAKUBN)
  VALUES (1, 100, '東西商事', 0, 1, 0, 0, 0, 0, 0, 0), (1, 200, '南北物流', 0, 1, 0, 0, 0, 0, 0, 0);
INSERT INTO TAXMF (KAISYA, CD, ZDATE, RITU1, RITU2) VALUES (1, 1, 20191001, 8, 10);
INSERT INTO SNAME (KAISYA, MAIN, SUB, NM, VALUE1, VALUE2) VALUES
  (1, 999, 40, '商品店舗ロック', 0, 0),
  (1, 999, 48, 'JANヘッダ', 45, 21),
  (1, 999, 303, '移動端数', 0, 0),
  (1, 999, 304, '売上端数', 0, 0),
  (1, 999, 305, '棚卸端数', 0, 0),
  (1, 8, 1, 'レッド', 0, 0), (1, 8, 2, 'ブルー', 0, 0),
  (1, 6, 1, 'Ｓ', 0, 0), (1, 6, 2, 'Ｍ', 0, 0),
  (1, 3, 1, '春夏', 0, 0), (1, 3, 2, '秋冬', 0, 0);
INSERT INTO SYOHN (KAISYA, TENPO, CD, NM, BUMON, MAKER, SIIRE, URITAX, SIRTAX, ITAK, SETKUB, UKIN, UKINS, DKIN, DKINS, DELDATE) VALUES
  (1, 1, 4901234567894, 'チョコレート', 10, 1, 100, 1, 1, 0, 0, 150, 165, 100, 110, 0),
  (1, 1, 4909876543212, 'ボールペン', 20, 2, 200, 1, 1, 0, 0, 200, 220, 120, 132, 0),
  (1, 2, 4901234567894, 'チョコレート', 10, 1, 100, 1, 1, 0, 0, 150, 165, 100, 110, 0),
  (1, 2, 4909876543212, 'ボールペン', 20, 2, 200, 1, 1, 0, 0, 200, 220, 120, 132, 0);
