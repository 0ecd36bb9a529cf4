-- Stand-in for the YunApp shop's MySQL database (it is the YunApp shop's, not ours): only the
-- tables and columns that SyncOrders reads or writes, with a few rows for a run. Loaded into
-- MariaDB by stubs/YunApp/mariadb.sh.
CREATE TABLE IF NOT EXISTS `user` (
  `id` INT NOT NULL AUTO_INCREMENT PRIMARY KEY,
  `sno` VARCHAR(32), `username` VARCHAR(64) NOT NULL, `password` VARCHAR(64), `name` VARCHAR(64),
  `phone` VARCHAR(32), `email` VARCHAR(128), `birthDay` DATETIME NULL, `limit_num` INT,
  `regist_time` VARCHAR(32), `last_login_time` VARCHAR(32) NULL, `enable` INT, `priority` INT,
  `roleType` VARCHAR(32), `recvAddr` VARCHAR(255) NULL, `pic` VARCHAR(255) NULL, `del` INT,
  `pcLastLoginTime` VARCHAR(32) NULL, `mobileLastLoginTime` VARCHAR(32) NULL
) DEFAULT CHARSET=utf8mb4;
CREATE TABLE IF NOT EXISTS `classify` (
  `id` INT NOT NULL AUTO_INCREMENT PRIMARY KEY, `name` VARCHAR(64), `parentId` INT
) DEFAULT CHARSET=utf8mb4;
CREATE TABLE IF NOT EXISTS `goods` (
  `id` INT NOT NULL AUTO_INCREMENT PRIMARY KEY, `barCode` VARCHAR(64), `name` VARCHAR(128),
  `price` DECIMAL(10,2), `classifyId` INT, `stock` INT
) DEFAULT CHARSET=utf8mb4;
CREATE TABLE IF NOT EXISTS `_orderlist` (
  `id` INT NOT NULL AUTO_INCREMENT PRIMARY KEY, `sno` VARCHAR(32), `username` VARCHAR(64),
  `status` VARCHAR(32), `total` DECIMAL(10,2), `createTime` VARCHAR(32)
) DEFAULT CHARSET=utf8mb4;
INSERT INTO `classify` (`name`, `parentId`) SELECT '饮料', 0 FROM DUAL WHERE NOT EXISTS (SELECT 1 FROM `classify`);
INSERT INTO `classify` (`name`, `parentId`) SELECT '零食', 0 FROM DUAL WHERE (SELECT COUNT(*) FROM `classify`) = 1;
INSERT INTO `goods` (`barCode`, `name`, `price`, `classifyId`, `stock`) SELECT 'A1', '可乐', 1.50, 1, 100 FROM DUAL WHERE NOT EXISTS (SELECT 1 FROM `goods`);
INSERT INTO `goods` (`barCode`, `name`, `price`, `classifyId`, `stock`) SELECT 'B2', '薯片', 2.20, 2, 50 FROM DUAL WHERE (SELECT COUNT(*) FROM `goods`) = 1;
INSERT INTO `user` (`sno`, `username`, `password`, `name`, `phone`, `email`, `limit_num`, `regist_time`, `enable`, `priority`, `roleType`, `del`)
  SELECT '1', 'demo', '', 'demo', '600000001', 'demo@shop.example', 1, '2026-01-01', 1, 1, 'customer', 0 FROM DUAL WHERE NOT EXISTS (SELECT 1 FROM `user`);
INSERT INTO `_orderlist` (`sno`, `username`, `status`, `total`, `createTime`) SELECT 'Y1001', 'demo', '待发货', 3.00, '2026-01-02' FROM DUAL WHERE NOT EXISTS (SELECT 1 FROM `_orderlist`);
INSERT INTO `_orderlist` (`sno`, `username`, `status`, `total`, `createTime`) SELECT 'Y1002', 'demo', '已完成', 4.40, '2026-01-03' FROM DUAL WHERE (SELECT COUNT(*) FROM `_orderlist`) = 1;
