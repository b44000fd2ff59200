-- The CRM service stand-in's data, made afresh at each start: organisations, users, object
-- types with their fields, and two object tables.
CREATE TABLE orgs (name TEXT PRIMARY KEY, server TEXT NOT NULL);
CREATE TABLE users (id INTEGER PRIMARY KEY, org TEXT NOT NULL, name TEXT NOT NULL, password TEXT NOT NULL);
CREATE TABLE objects (name TEXT PRIMARY KEY, label TEXT NOT NULL, pos INTEGER NOT NULL);
CREATE TABLE fields (object TEXT NOT NULL, name TEXT NOT NULL, label TEXT NOT NULL, type TEXT NOT NULL,
  selectable INTEGER NOT NULL, pos INTEGER NOT NULL, PRIMARY KEY (object, name));

INSERT INTO orgs VALUES ('demo', '127.0.0.1');
INSERT INTO users VALUES (1001, 'demo', 'admin', 'pass123'), (1002, 'demo', 'sales', 'sales1');

INSERT INTO objects VALUES ('account', '客户', 1), ('opportunity', '销售机会', 2);
INSERT INTO fields VALUES
  ('account', 'id', '编号', '数字', 0, 0),
  ('account', 'name', '客户名称', '文本', 1, 1),
  ('account', 'city', '城市', '文本', 1, 2),
  ('account', 'employees', '员工人数', '数字', 1, 3),
  ('account', 'share', '市场份额', '百分比', 1, 4),
  ('opportunity', 'id', '编号', '数字', 0, 0),
  ('opportunity', 'title', '主题', '文本', 1, 1),
  ('opportunity', 'amount', '金额', '数字', 1, 2),
  ('opportunity', 'probability', '可能性', '百分比', 1, 3),
  ('opportunity', 'stage', '阶段', '文本', 1, 4);

CREATE TABLE account (id INTEGER PRIMARY KEY AUTOINCREMENT, name TEXT, city TEXT, employees INTEGER, share REAL);
INSERT INTO account (id, name, city, employees, share) VALUES
  (1, '华东机械', '上海', 120, 12.5),
  (2, '北方电器', '北京', 85, 8),
  (3, '南粤贸易', '广州', 40, 3.5),
  (4, '西部物流', '成都', 230, 20),
  (5, '江南纺织', '杭州', 60, 6.25);

CREATE TABLE opportunity (id INTEGER PRIMARY KEY AUTOINCREMENT, title TEXT, amount REAL, probability INTEGER, stage TEXT);
INSERT INTO opportunity (id, title, amount, probability, stage) VALUES
  (1, '机床更新', 250000, 60, '谈判'),
  (2, '空调采购', 80000, 30, '初步接触'),
  (3, '仓储系统', 420000, 80, '合同'),
  (4, '年度运输', 150000, 50, '方案');
